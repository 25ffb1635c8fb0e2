<%@ Page Language="C#" AutoEventWireup="false" Inherits="cdata" %>
<form id="form1" runat="server"></form>

<%@ Page Language="C#" AutoEventWireup="false" Inherits="getrequest" %>
<form id="form1" runat="server"></form>

<%@ Page Language="C#" AutoEventWireup="false" Inherits="LogOff" %>

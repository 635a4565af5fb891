<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.RequestUrl_customLogin" %>
<form id="Form1" runat="server"></form>

<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.main_Login" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>登录</title></head>
<body><form id="Form1" runat="server"><asp:Label ID="lblStatus" runat="server" /></form></body></html>

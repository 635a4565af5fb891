<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.openLink" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>openLink</title></head>
<body><form id="Form1" runat="server"></form></body></html>

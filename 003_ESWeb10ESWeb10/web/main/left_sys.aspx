<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.main_left_sys" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>left</title><link rel="stylesheet" href="../css/es.css" /></head>
<body class="left"><form id="Form1" runat="server"></form></body></html>

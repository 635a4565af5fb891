<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.left_begin1" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>left</title><link rel="stylesheet" href="../css/es.css" /></head>
<body class="left"><form id="form1" runat="server"><asp:TreeView ID="tvTreeView" runat="server" /></form></body></html>

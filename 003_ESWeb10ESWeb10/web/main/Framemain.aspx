<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.main_Framemain" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>main</title><link rel="stylesheet" href="../css/es.css" /></head>
<body class="main"><iframe id="work" name="work" src="<%# string.IsNullOrEmpty(sUrl) ? "about:blank" : "../Appfunc/main.aspx" + sUrl %>"></iframe></body></html>

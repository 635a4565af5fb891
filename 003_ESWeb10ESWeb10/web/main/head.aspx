<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Main_head" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>head</title><link rel="stylesheet" href="../css/es.css" /></head>
<body class="head">
  <span class="title" title="<%# HttpUtility.HtmlAttributeEncode(sShowInfo) %>"><%# HttpUtility.HtmlEncode(m_sTitle) %></span>
  <span class="user"><%# HttpUtility.HtmlEncode(m_sLoginInfoForShow) %></span>
  <a href="left_begin.aspx" target="left">我的工作</a>
  <span id="pnlOwn" runat="server"><a href="left_me.aspx" target="left">个人设置</a> <a href="left_log.aspx" target="left">日志</a></span>
  <span id="pnlMenuSys" runat="server"><a href="left_sys.aspx" target="left">系统管理</a></span>
  <a href="../index.aspx" target="_top">退出</a>
</body></html>

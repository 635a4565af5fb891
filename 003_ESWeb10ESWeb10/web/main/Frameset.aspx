<%@ Page ClassName="main_Frameset_upper" Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Main_FrameSet" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title><%# a %></title></head>
<frameset rows="64,*,48" onunload="navigator.sendBeacon('../leave.aspx', new URLSearchParams({useBy: 'checkout'}))">
  <frame name="head" src="head.aspx" scrolling="no" />
  <frameset cols="220,*">
    <frame name="left" src="left_begin.aspx" />
    <frame name="main" src="Framemain.aspx" />
  </frameset>
  <frame name="msg" src="../Appfunc/currentMsg.aspx" />
</frameset>
</html>

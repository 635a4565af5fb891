<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.main_left_log" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>log</title><link rel="stylesheet" href="../css/es.css" /></head>
<body class="left"><form id="Form1" runat="server">
  <div><input type="checkbox" id="chkRptName" runat="server" />表单 <asp:DropDownList ID="cboRptName" runat="server" /></div>
  <div><input type="checkbox" id="chkDesc" runat="server" />说明 <asp:TextBox ID="txtDesc" runat="server" /></div>
  <div><input type="checkbox" id="chkDate" runat="server" />日期 <asp:TextBox ID="txtStartDate" runat="server" /><img id="CalendarStart" runat="server" alt="" />
    - <asp:TextBox ID="txtEndDate" runat="server" /><img id="CalendarEnd" runat="server" alt="" /></div>
  <div id="divSub2" runat="server"></div>
</form></body></html>

<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_view" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>视图</title><link rel="stylesheet" href="../css/es.css" /></head>
<body><form id="Form1" runat="server">
  <asp:LinkButton ID="btnGotoCond" runat="server" Text="条件" />
  <span id="export" runat="server"><a href="javascript:void(0)" onclick="window.open('exportView.aspx', 'exportView', 'width=480,height=240')">导出</a></span>
  <asp:Label ID="lbl1" runat="server" />
  <es:DataGridEx ID="dbGrid1" runat="server" AutoGenerateColumns="true" AllowSorting="true" CellPadding="3" OnSortCommand="dataGridSort" />
  <div class="pager">共 <asp:Label ID="lblRecordNum" runat="server" /> 条
    <asp:LinkButton ID="btnFirst" runat="server" CommandArgument="first" OnCommand="PageChange" Text="首页" /><asp:Label ID="lblFirst" runat="server" Text="首页" />
    <asp:LinkButton ID="btnPre" runat="server" CommandArgument="pre" OnCommand="PageChange" Text="上一页" /><asp:Label ID="lblPre" runat="server" Text="上一页" />
    <asp:LinkButton ID="btnNext" runat="server" CommandArgument="next" OnCommand="PageChange" Text="下一页" /><asp:Label ID="lblNext" runat="server" Text="下一页" />
    <asp:LinkButton ID="btnLast" runat="server" CommandArgument="last" OnCommand="PageChange" Text="末页" /><asp:Label ID="lblLast" runat="server" Text="末页" />
    第 <asp:Label ID="lblCurPage" runat="server" /> / <asp:Label ID="lblPageNum" runat="server" /> 页
    <asp:TextBox ID="txtCurPage" runat="server" Columns="3" /><asp:Button ID="btnGo" runat="server" Text="转到" />
  </div>
  <asp:HiddenField ID="hidEportPara" runat="server" />
</form></body></html>

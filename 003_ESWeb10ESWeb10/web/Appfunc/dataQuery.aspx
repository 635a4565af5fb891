<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_dataQuery" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>数据查询</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript" src="rowCmds.js"></script></head>
<body><form id="Form1" runat="server">
  <asp:LinkButton ID="btnGotoCond" runat="server" Text="查询条件" />
  <span id="export" runat="server"><a href="#" onclick="window.open('Export.aspx');return false;">导出</a></span>
  <span id="rowCmds"></span>
  <asp:Label ID="lbl0" runat="server" />
  <es:DataGridEx ID="dbGrid0" runat="server" AutoGenerateColumns="true" AllowSorting="true" OnSortCommand="dataGridSort" CellPadding="3">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><input type="checkbox" name="chk" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="_rcId" />
      <asp:ButtonColumn CommandName="Select" Text="明细" />
      <asp:HyperLinkColumn Text="流程" DataNavigateUrlFormatString="srcTree.aspx?wiId={0}" Target="_blank" />
      <asp:ButtonColumn CommandName="open" Text="打开" />
      <asp:ButtonColumn CommandName="redo" Text="重做" />
      <asp:ButtonColumn CommandName="undo" Text="撤回" />
      <asp:ButtonColumn CommandName="update" Text="修改" />
      <asp:ButtonColumn CommandName="Delete" Text="删除" />
    </Columns>
  </es:DataGridEx>
  <asp:Panel ID="panelMain" runat="server" />
  <div class="pager">共 <asp:Label ID="lblRecordNum" runat="server" /> 条
    <asp:LinkButton ID="btnFirst" runat="server" CommandArgument="first" OnCommand="PageChange" Text="首页" /><asp:Label ID="lblFirst" runat="server" Text="首页" />
    <asp:LinkButton ID="btnPre" runat="server" CommandArgument="pre" OnCommand="PageChange" Text="上一页" /><asp:Label ID="lblPre" runat="server" Text="上一页" />
    <asp:LinkButton ID="btnNext" runat="server" CommandArgument="next" OnCommand="PageChange" Text="下一页" /><asp:Label ID="lblNext" runat="server" Text="下一页" />
    <asp:LinkButton ID="btnLast" runat="server" CommandArgument="last" OnCommand="PageChange" Text="末页" /><asp:Label ID="lblLast" runat="server" Text="末页" />
    第 <asp:Label ID="lblCurPage" runat="server" /> / <asp:Label ID="lblPageNum" runat="server" /> 页
    <asp:TextBox ID="txtCurPage" runat="server" Columns="3" /><asp:Button ID="btnGo" runat="server" Text="转到" />
  </div>
</form>
<script type="text/javascript">esRowCmds('dbGrid0', 'rowCmds');</script>
</body></html>

<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ESWeb10.ESWeb10.DefinedUrlList" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>外部链接</title><link rel="stylesheet" href="../css/es.css" />
<script>
// Opens a link for adding (AddRs) or editing (EditRs: its id and the list's page and sort follow).
function PopShowDUrl(type, id) { location.href = 'DefinedUrl.aspx?sType=' + type + (type == 'EditRs' ? '&sUrlID=' + id : ''); }
// The ids of the ticked rows go to hidDelOuterLinkIds ("3,7,"); false when none is ticked.
function IsSeledItem(grid) {
  var rows = document.getElementById(grid).rows, ids = '';
  for (var i = 1; i < rows.length; i++) {
    var c = rows[i].cells, chk = c[0].getElementsByTagName('input')[0];
    if (chk && chk.checked) ids += c[c.length - 1].innerText.trim() + ',';
  }
  document.getElementById('hidDelOuterLinkIds').value = ids;
  if (ids == '') { alert('请选择要删除的链接。'); return false; }
  return confirm('删除所选链接？');
}
</script></head>
<body><form id="Form1" runat="server">
  <input type="button" id="btnAdd" runat="server" value="新建" onclick="PopShowDUrl('AddRs', '')" />
  <asp:Button ID="btnDel" runat="server" Text="删除" />
  <asp:Label ID="lbl1" runat="server" />
  <es:DataGridEx ID="dbGridDefinedUrl" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" OnSortCommand="Sort_Grid"><Columns><asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn><asp:ButtonColumn CommandName="Edit" Text="修改" /><asp:BoundColumn DataField="class" SortExpression="class" /><asp:BoundColumn DataField="name" SortExpression="name" /><asp:BoundColumn DataField="path" SortExpression="path" /><asp:BoundColumn DataField="LinkDesc" SortExpression="LinkDesc" /><asp:BoundColumn DataField="ifshow" SortExpression="ifshow" /><asp:BoundColumn DataField="ifOpen" SortExpression="ifOpen" /><asp:TemplateColumn><ItemTemplate> <asp:Label ID="lbLinkId" runat="server" Text='<%# Eval("id") %>' /></ItemTemplate></asp:TemplateColumn></Columns></es:DataGridEx>
  <asp:Label ID="lblRecordNum" runat="server" />
  <asp:LinkButton ID="btnFirst" runat="server" Text="首页" CommandArgument="first" OnCommand="PageChange" />
  <asp:Label ID="lblFirst" runat="server" />
  <asp:LinkButton ID="btnPre" runat="server" Text="上一页" CommandArgument="pre" OnCommand="PageChange" />
  <asp:Label ID="lblPre" runat="server" />
  <asp:LinkButton ID="btnNext" runat="server" Text="下一页" CommandArgument="next" OnCommand="PageChange" />
  <asp:Label ID="lblNext" runat="server" />
  <asp:LinkButton ID="btnLast" runat="server" Text="末页" CommandArgument="last" OnCommand="PageChange" />
  <asp:Label ID="lblLast" runat="server" />
  <asp:Label ID="lblCurPage" runat="server" />
  <asp:Label ID="lblPageNum" runat="server" />
  <asp:TextBox ID="txtCurPage" runat="server" />
  <asp:Button ID="btnGo" runat="server" Text="转到" />
  <asp:Panel ID="panelMain" runat="server" />
  <input type="hidden" id="hidDelOuterLinkIds" runat="server" />
</form></body></html>

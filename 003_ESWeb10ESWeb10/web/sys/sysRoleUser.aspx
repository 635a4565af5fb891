<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ESWeb10.ESWeb10.sysRoleUser" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>角色用户</title><link rel="stylesheet" href="../css/es.css" />
<script>
function $(id) { return document.getElementById(id); }
// Picks users in sysSelectUsers, starting from the users listed; they come back listed.
function selUsers() {
  var r = $('grd') ? $('grd').rows : [], ids = [], nms = [];
  for (var i = 1; i < r.length; i++) { ids.push(r[i].cells[1].innerText.trim()); nms.push(r[i].cells[3].innerText.trim()); }
  window.open('sysSelectUsers.aspx?Ids=' + ids.join(',') + '&Names=' + encodeURIComponent(nms.join(',')), 'users', 'width=640,height=480');
}
function ReturnSelectUsers(ids, names) { $('hidAclUsers').value = ids == '' ? 'null' : ids; __doPostBack('refreshSelf', ''); }
// The users listed (the role's, or those picked) are its members: they start ticked, and OK keeps the ticked ones.
window.addEventListener('load', function () {
  if (!$('grd')) return;
  var r = $('grd').rows;
  for (var i = 1; i < r.length; i++) { var chk = r[i].cells[0].getElementsByTagName('input')[0]; if (chk) chk.checked = true; }
});
</script></head>
<body><form id="Form1" runat="server">
  <input type="text" id="txtName" runat="server" />
  <div id="lblCount" runat="server"></div>
  <asp:CheckBox ID="chkAll" runat="server" />
  <div id="divUsers" runat="server"></div>
  <es:DataGridEx ID="grd" runat="server" ><Columns><asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn></Columns></es:DataGridEx>
  <input type="button" value="选择用户..." onclick="selUsers()" />
  <asp:Button ID="btnOk" runat="server" Text="确定" />
  <asp:Button ID="btnCancel" runat="server" Text="取消" />
  <asp:LinkButton ID="refreshSelf" runat="server" Text="刷新" />
  <input type="hidden" id="hidBuiltIn" runat="server" />
  <input type="hidden" id="hidAclUsers" runat="server" />
  <input type="hidden" id="hidIsOuter" runat="server" />
</form></body></html>

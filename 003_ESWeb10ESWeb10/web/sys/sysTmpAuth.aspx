<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.sysTmpAuth" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>模板权限</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
// Puts the rights table into hidData, a line for each row of its 26 fields, and saves it through linkSave.
function saveAcl() {
  var t = document.getElementById('tbAcl'), rows = [];
  for (var i = 1; t && i < t.rows.length; i++) {
    var c = t.rows[i].cells, f = [];
    for (var j = 0; j < c.length; j++) {
      var k = c[j].getElementsByTagName('input')[0], n = c[j].firstChild;
      f.push(k && k.type == 'checkbox' ? (k.checked ? 'True' : 'False') : (n && n.nodeType == 3 ? n.nodeValue : ''));
    }
    rows.push(f.join('|'));
  }
  document.getElementById('hidData').value = rows.join('\n');
  __doPostBack('linkSave', '');
}
</script></head>
<body><form id="Form1" runat="server">
  <asp:CheckBox ID="chkAll" runat="server" />
  <select id="selFld" runat="server"></select>
  <div id="divAcl" runat="server"></div>
  <table><tr><td id="tdTab1" runat="server"></td></tr></table>
  <table><tr><td id="tdTab2" runat="server"></td></tr></table>
  <table><tr><td id="tdTab3" runat="server"></td></tr></table>
  <div id="tab1" runat="server"></div>
  <select id="selReadScope" runat="server"></select>
  <asp:CheckBox ID="chkSelf" runat="server" />
  <asp:CheckBox ID="chkBySub" runat="server" />
  <asp:CheckBox ID="chkFld1" runat="server" />
  <select id="selFld1" runat="server"></select>
  <asp:CheckBox ID="chkFld2" runat="server" />
  <select id="selFld2" runat="server"></select>
  <asp:CheckBox ID="chkFld3" runat="server" />
  <select id="selFld3" runat="server"></select>
  <asp:CheckBox ID="chkFld4" runat="server" />
  <select id="selFld4" runat="server"></select>
  <asp:CheckBox ID="chkFld5" runat="server" />
  <input type="text" id="txtDesc" runat="server" />
  <div id="tab2" runat="server"></div>
  <select id="selhideScope" runat="server"></select>
  <div id="divSelFld" runat="server"></div>
  <asp:TreeView ID="tvTreeView" runat="server" />
  <div id="tab3" runat="server"></div>
  <select id="selScope" runat="server"></select>
  <asp:CheckBox ID="chkOnlySelf" runat="server" />
  <div id="divFld" runat="server"></div>
  <asp:TreeView ID="tv2" runat="server" />
  <input type="button" id="btnAddRole" runat="server" value="加角色" />
  <input type="button" id="btnAddUser" runat="server" value="加用户" />
  <input type="button" id="btnDelItem" runat="server" value="删除" />
  <input type="button" id="btnAcl" runat="server" value="字段权限" />
  <input type="button" id="btnSave" runat="server" value="保存" onclick="saveAcl()" />
  <input type="button" id="btnCancel" runat="server" value="取消" />
  <asp:LinkButton ID="linkSave" runat="server" Text="保存" />
  <input type="hidden" id="hidRoleIds" runat="server" />
  <input type="hidden" id="hidRoleNames" runat="server" />
  <input type="hidden" id="hidData" runat="server" />
  <input type="hidden" id="hidRtId" runat="server" />
  <input type="hidden" id="hidRtName" runat="server" />
  <input type="hidden" id="hidIsOuter" runat="server" />
</form></body></html>

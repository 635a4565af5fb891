<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.DefinedUrl" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>外部链接</title><link rel="stylesheet" href="../css/es.css" />
<script>
function $(id) { return document.getElementById(id); }
// The roles that may see the link ("," between roles; "|" between the roles' department lists).
function ShowLinkAcl(roleIds, roleNames, deptIds, deptNames) {
  var r = roleIds == '' ? [] : roleIds.split(','), n = roleNames.split(','), d = deptIds.split('|'), dn = deptNames.split('|'), roles = [], depts = [];
  for (var i = 0; i < r.length; i++) { roles.push(r[i] + '|' + n[i]); depts.push((d[i] || '') + '|' + (dn[i] || '')); }
  $('hidRoleIds').value = roleIds; $('hidRoleNames').value = roleNames;
  $('hidRoles').value = roles.join(':'); $('hidDepts').value = depts.join(':');
  $('divRoles').innerText = roleNames;
}
function ReturnSelectRoles(ids, names) { var d = ids == '' ? '' : new Array(ids.split(',').length).join('|'); ShowLinkAcl(ids, names, d, d); }
function selRoles() { window.open('ShowSelectRoles.aspx?Ids=' + $('hidRoleIds').value + '&Nms=' + encodeURIComponent($('hidRoleNames').value), 'roles', 'width=420,height=320'); }
function checkUrlData() { if ($('txtUrlName').value.trim() == '') { alert('请输入链接名称。'); return false; } return true; }
// The template folder ("A,B" below A) under which the link shows in the menu; 清除 clears it.
function setRtClass(v) { $('txtRtClass').value = v; $('hidRtClass').value = v; $('hidTmpClassId').value = ''; }
function GoDefinedUrlList() { location.href = 'DefinedUrlList.aspx?sSendDgridCurPage=' + $('hidDridCurPage').value + '&sSendDgridSortExp=' + encodeURIComponent($('hidDridSortExp').value); }
function IsAddNextRecord() { if (confirm('已保存。继续新建？')) location.href = 'DefinedUrl.aspx?sType=AddRs'; else GoDefinedUrlList(); }
</script></head>
<body><form id="Form1" runat="server">
  <asp:TextBox ID="txtRtClass" runat="server" onchange="setRtClass(this.value)" />
  <asp:TextBox ID="txtUrlName" runat="server" />
  <asp:TextBox ID="txtUrlPath" runat="server" />
  <es:DataGridEx ID="grd" runat="server" ></es:DataGridEx>
  <asp:TextBox ID="txtUrlDes" runat="server" />
  <asp:DropDownList ID="cboIsView" runat="server" />
  <asp:DropDownList ID="cboIsOpen" runat="server" />
  <div id="divRoles" runat="server"></div> <input type="button" id="btnRoles" value="角色..." onclick="selRoles()" />
  <asp:Button ID="btnSave" runat="server" Text="保存" />
  <input type="button" id="cmdClear" runat="server" value="清除" onclick="setRtClass('')" />
  <input type="hidden" id="hidRtClass" runat="server" />
  <input type="hidden" id="hidsType" runat="server" />
  <input type="hidden" id="hidLinkid" runat="server" />
  <input type="hidden" id="hidDridCurPage" runat="server" />
  <input type="hidden" id="hidDridSortExp" runat="server" />
  <input type="hidden" id="hidRoleIds" runat="server" />
  <input type="hidden" id="hidRoleNames" runat="server" />
  <input type="hidden" id="hidDeptIds" runat="server" />
  <input type="hidden" id="hidDeptNames" runat="server" />
  <input type="hidden" id="hidRoles" runat="server" />
  <input type="hidden" id="hidDepts" runat="server" />
  <input type="hidden" id="hidTmpClassId" runat="server" />
</form></body></html>

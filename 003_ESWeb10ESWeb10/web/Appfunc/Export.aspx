<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Export" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>导出</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
// Asks the server for the template's workbook (getExportUrl) and downloads it from the URL it answers.
function doExport() {
  var x = new XMLHttpRequest();
  x.open("POST", "../RequestUrl/getExportUrl.aspx", false);
  x.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
  x.setRequestHeader("xh-id", "export");
  x.send("sTid=" + encodeURIComponent(document.getElementById("hidRtId").value) + "&sPath=" +
    encodeURIComponent(document.getElementById("txtPath").value) + "&urlInBw=" + encodeURIComponent(location.href));
  var r = eval("(" + x.responseText + ")");
  if (r.isOk) location.href = r.sRturl; else document.getElementById("message").innerText = r.errMsg || x.responseText;
}
</script></head>
<body><form id="Form1" runat="server"><table>
  <tr><td>保存到：<input type="text" id="txtPath" runat="server" /></td></tr>
  <tr><td><asp:CheckBox ID="chkName" runat="server" Checked="true" /> <asp:CheckBox ID="chkDate" runat="server" Checked="true" />
    <asp:CheckBox ID="chkFiller" runat="server" /> <asp:CheckBox ID="chkNo" runat="server" /> <asp:CheckBox ID="chkProtect" runat="server" /></td></tr>
  <tr><td id="message" runat="server"></td></tr>
  <tr><td><input type="hidden" id="hidRtId" runat="server" /><input type="button" id="tdOk" runat="server" value="确定" onclick="doExport()" /></td></tr>
</table></form></body></html>

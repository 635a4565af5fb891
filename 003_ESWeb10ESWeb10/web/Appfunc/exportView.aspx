<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.exportView" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>导出视图</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
// Asks the server for the view's rows as a file (getExportViewUrl) and downloads it from the URL it answers.
function doExport() {
  var t = document.getElementById("rdoFileType1").checked ? 1 : document.getElementById("rdoFileType2").checked ? 2 : 0;
  var x = new XMLHttpRequest();
  x.open("POST", "../RequestUrl/getExportViewUrl.aspx?fileType=" + t + "&exportAll=" + document.getElementById("rdoAll").checked, false);
  x.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
  x.setRequestHeader("xh-id", "export");
  x.send("sPath=" + encodeURIComponent(document.getElementById("txtPath").value));
  var r = eval("(" + x.responseText + ")");
  if (r.isOk) location.href = r.sRturl; else document.getElementById("message").innerText = r.errMsg || x.responseText;
}
</script></head>
<body><form id="Form1" runat="server"><table>
  <tr><td><asp:RadioButton ID="rdoFileType0" runat="server" GroupName="t" Text="Excel" Checked="true" /> <asp:RadioButton ID="rdoFileType2" runat="server" GroupName="t" Text="Excel 2007" />
    <asp:RadioButton ID="rdoFileType1" runat="server" GroupName="t" Text="文本" /></td></tr>
  <tr><td><asp:RadioButton ID="rdoCurrentPage" runat="server" GroupName="p" Text="当前页" Checked="true" /> <asp:RadioButton ID="rdoAll" runat="server" GroupName="p" Text="全部" /></td></tr>
  <tr><td>保存到：<input type="text" id="txtPath" runat="server" /> <input type="text" id="txtFileName" runat="server" /></td></tr>
  <tr><td id="message" runat="server"></td></tr>
  <tr><td><input type="button" id="tdOk" runat="server" value="确定" onclick="doExport()" /></td></tr>
</table></form></body></html>

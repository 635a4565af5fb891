<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_rcHead" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>rcHead</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  // 4: a new form of the report in the frame below; 2: its records.
  function clkMenu(n) {
    var rep = encodeURIComponent(document.getElementById('hidRepRef').value), flag = encodeURIComponent(document.getElementById('hidFlag').value);
    parent.frames['rcMain'].location.href = (n == 2 ? 'dataQuery.aspx?repref=' + rep : 'main.aspx?repref=' + rep + '&aepUrl=rcFrame.aspx&isReadOnly=0') + '&flag=' + flag;
  }
</script></head>
<body class="head">
<form id="form1" runat="server">
  <span class="title"><%# HttpUtility.HtmlEncode(msRptName) %></span>
  <input type="button" id="btnAdd" runat="server" value="新建" onclick="clkMenu(4)" />
  <input type="hidden" id="hidRepRef" runat="server" /><input type="hidden" id="hidFlag" runat="server" />
</form>
</body></html>

<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.Appfunc_rcHead" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>rcHead</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  // 1 (新建): a new form of the report in the frame below; 2 (a query's) and 4 (the menus'): its records.
  function clkMenu(n) {
    var rep = encodeURIComponent(document.getElementById('hidRepRef').value), flag = encodeURIComponent(document.getElementById('hidFlag').value);
    parent.frames['rcMain'].location.href = (n == 1 ? 'main.aspx?repref=' + rep + '&aepUrl=rcFrame.aspx&isReadOnly=0' : 'dataQuery.aspx?repref=' + rep) + '&flag=' + flag;
  }
</script></head>
<body class="head">
<form id="form1" runat="server">
  <span class="title"><%# HttpUtility.HtmlEncode(msRptName) %></span>
  <input type="button" id="btnAdd" runat="server" value="新建" onclick="clkMenu(1)" />
  <input type="hidden" id="hidRepRef" runat="server" /><input type="hidden" id="hidFlag" runat="server" />
</form>
</body></html>

<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.prePrintOptions" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>打印选项</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  // Hands the chosen options to the form that opened the dialog (its doPrint prints and then calls afterPrint.aspx).
  function ok() {
    var o = { range: document.getElementById('rngAll').checked ? 'all' : 'sheet', copies: parseInt(document.getElementById('copies').value, 10) || 1 };
    if (window.opener && window.opener.doPrint) window.opener.doPrint(o); else window.print();
    window.close();
  }
</script></head>
<body>
<form id="Form1" runat="server">
  <fieldset><legend>打印范围</legend>
    <label><input type="radio" name="rng" id="rngSheet" checked="checked" />当前工作表</label>
    <label><input type="radio" name="rng" id="rngAll" />所有工作表</label>
  </fieldset>
  <label>份数 <input type="number" id="copies" value="1" min="1" /></label>
  <input type="button" value="确定" onclick="ok()" /> <input type="button" value="取消" onclick="window.close()" />
</form>
</body></html>

<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.SelGrid" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>SelGrid</title><link rel="stylesheet" href="../css/es.css" /></head>
<body>
<form id="Form1" runat="server">
  <asp:ListBox ID="lstUsers" runat="server" SelectionMode="Multiple" Rows="12" />
  <input type="hidden" id="hiduserid" runat="server" /><input type="hidden" id="hidusername" runat="server" />
  <input type="button" value="确定" onclick="pick()" />
</form>
<script type="text/javascript">
  // Hands the chosen users' ids and names to the pre-save dialog's fields f and g.
  function pick() {
    var q = new URLSearchParams(location.search), ids = [], names = [], o = document.getElementById('lstUsers').options;
    for (var i = 0; i < o.length; i++) if (o[i].selected) { ids.push(o[i].value); names.push(o[i].text); }
    opener.document.getElementById(q.get('f')).value = ids.join(','); opener.document.getElementById(q.get('g')).value = names.join(',');
    window.close();
  }
</script>
</body></html>

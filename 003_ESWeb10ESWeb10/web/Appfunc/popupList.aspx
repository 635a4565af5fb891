<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.popupList" %>
<%@ Register TagPrefix="es" Namespace="ESWeb10.ESWeb10" Assembly="ESWeb10" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>popupList</title><link rel="stylesheet" href="../css/es.css" />
<script type="text/javascript">
  // The picker of a list field: a click on a row takes its value (the list field that fills the form's field),
  // OK fills the form's field named by the query's f.
  var ESWeb = { res: {} }, grid = { id: 'dtGrid', multi: false }, picked = [];
  function initDtGrid(id, tabStyle, multi) { grid.id = id; grid.multi = multi; }
  function rowClicked(e) {
    var tr = e.target.closest('tr'); if (!tr || tr.rowIndex < 1 || typeof maFillFld == 'undefined') return;
    var v = tr.cells[maFillFld[0].fmColInGrid].textContent;
    if (grid.multi) { var i = picked.indexOf(v); if (i < 0) picked.push(v); else picked.splice(i, 1); } else picked = [v];
  }
  function pick() {
    var f = new URLSearchParams(location.search).get('f');
    // The picked value goes into the form's box, which then changes as a typed one does (the form's requestCal).
    var b = opener && f && opener.document.getElementsByName(f)[0];
    if (b) { b.value = picked.join(','); b.dispatchEvent(new opener.Event('change', { bubbles: true })); }
    window.close();
  }
  // Search: the filter page (dataFilter.aspx) keeps the conditions over the list's columns; once it closes, Search
  // posts back and applies them.
  var filterClosed = false;
  function openFilter() {
    if (filterClosed) { filterClosed = false; return true; }
    var w = window.open('dataFilter.aspx?tbName=' + encodeURIComponent(new URLSearchParams(location.search).get('name')), 'dataFilter', 'width=640,height=360');
    var t = setInterval(function () { if (w.closed) { clearInterval(t); filterClosed = true; document.getElementById('btnSearch').click(); } }, 300);
    return false;
  }
</script></head>
<body>
<form id="frmDataList" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <table><tr>
    <td id="tdSearch" runat="server" valign="top"><asp:TreeView ID="tv" runat="server" /></td>
    <td id="tdImg" runat="server"></td>
    <td valign="top">
      <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
        <input type="button" id="btnOk" runat="server" value="OK" onclick="pick()" />
        <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close()" />
        <asp:Button ID="btnSearch" runat="server" Text="Search" OnClientClick="return openFilter();" />
        <asp:Label ID="lblRecordNum" runat="server" />
        <asp:LinkButton ID="btnFirst" runat="server" Text="|&lt;" CommandArgument="first" OnCommand="PageChange" /><asp:Label ID="lblFirst" runat="server" Text="|&lt;" />
        <asp:LinkButton ID="btnPre" runat="server" Text="&lt;" CommandArgument="pre" OnCommand="PageChange" /><asp:Label ID="lblPre" runat="server" Text="&lt;" />
        <asp:LinkButton ID="btnNext" runat="server" Text="&gt;" CommandArgument="next" OnCommand="PageChange" /><asp:Label ID="lblNext" runat="server" Text="&gt;" />
        <asp:LinkButton ID="btnLast" runat="server" Text="&gt;|" CommandArgument="last" OnCommand="PageChange" /><asp:Label ID="lblLast" runat="server" Text="&gt;|" />
        <asp:Label ID="lblCurPage" runat="server" />/<asp:Label ID="lblPageNum" runat="server" />
        <asp:TextBox ID="txtPageSize" runat="server" AutoPostBack="true" Columns="3" />
        <asp:Label ID="Label1" runat="server" /><asp:TextBox ID="txtCurPage" runat="server" Columns="3" /><asp:Button ID="btnGo" runat="server" Text="Go" />
        <es:DataGridEx ID="dtGrid" runat="server" AutoGenerateColumns="true" AllowSorting="true" CellPadding="3" OnSortCommand="dataGridSort" onclick="rowClicked(event)" />
        <asp:HiddenField ID="hidCond" runat="server" />
      </ContentTemplate></asp:UpdatePanel>
    </td>
  </tr></table>
</form>
</body></html>

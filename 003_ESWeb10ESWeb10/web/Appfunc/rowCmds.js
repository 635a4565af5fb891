// A list's row commands (Appfunc/haveDone.aspx): the page's code hides each row's command cells (明细, 流程, 重做, 撤回,
// 删除, 删除流程, as far as the row may use them; dataQuery.aspx: 锁定/解锁, 删除流程). The row clicked (at first the first
// row) is the chosen one: its commands show in the bar, each a link that clicks the row's hidden one (its confirmation,
// its postback or window). A case's later rows in dataQuery hold none of its cells (merged into its first row).
function esRowCmds(gridId, barId) {
  var grid = document.getElementById(gridId), bar = document.getElementById(barId);
  if (!grid || !bar) return;
  function offer(tr) {
    while (tr.rowIndex > 1 && tr.cells.length < grid.rows[0].cells.length) tr = grid.rows[tr.rowIndex - 1];
    for (var i = 1; i < grid.rows.length; i++) grid.rows[i].style.outline = '';
    tr.style.outline = '2px solid #F90';
    bar.innerHTML = '';
    for (var c = 0; c < tr.cells.length; c++) {
      var a = tr.cells[c].style.display == 'none' && tr.cells[c].getElementsByTagName('a')[0];
      if (!a) continue;
      var cmd = bar.appendChild(document.createElement('a'));
      cmd.href = '#';
      cmd.textContent = a.textContent;
      cmd.onclick = (function (hidden) { return function () { hidden.click(); return false; }; })(a);
      bar.appendChild(document.createTextNode(' '));
    }
  }
  for (var r = 1; r < grid.rows.length; r++) grid.rows[r].onclick = function (e) { if (e.target.tagName != 'A') offer(this); };
  if (grid.rows.length > 1) offer(grid.rows[1]);
}

// The form's links, attachments, printing and charts (issue 7): what main.aspx's esTools and its link fields call.
var es7 = {
  tools: function () { return document.getElementById('esTools'); },
  k: function () { return es7.tools().getAttribute('data-k'); },
  n: 0,
  sheet: null,
  // The form's cells as [{t,r,c,v}], read from its inputs f<field> and f<field>_<row> (data-cells: field → [t, r, c]).
  cells: function () {
    var map = JSON.parse(es7.tools().getAttribute('data-cells')), els = document.forms[0].elements, out = [];
    for (var i = 0; i < els.length; i++) {
      var m = /^f(\d+)(?:_(\d+))?$/.exec(els[i].name || ''), f = m && map[m[1]];
      if (f) out.push({ t: f[0], r: f[1] + (m[2] ? m[2] - 1 : 0), c: f[2], v: els[i].value });
    }
    return out;
  },
  // POSTs body (urlencoded) to url with an xh-id header and hands done the JSON-like answer.
  post: function (url, body, done) {
    var x = new XMLHttpRequest();
    x.open('POST', url);
    x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    x.setRequestHeader('xh-id', String(++es7.n));
    // getChart and delFile answer their JSON escaped as the inside of a string literal ({\"isOk\":true}).
    x.onload = function () {
      var t = x.responseText, o;
      try { o = new Function('return ' + (/^\{\\"/.test(t) ? JSON.parse('"' + t + '"') : t))(); } catch (e) { o = { isOk: false, errMsg: t }; }
      done(o);
    };
    x.send(body);
  }
};
function esEnc(v) { return encodeURIComponent(v); }

// A link field: openLink.aspx in a new window, with the link's cell and the form's cells (the page decodes v once more).
function esLink(a, fid) {
  var f = JSON.parse(es7.tools().getAttribute('data-cells'))[fid], m = /_(\d+)$/.exec(a.previousSibling.name || '');
  var r = f[1] + (m ? m[1] - 1 : 0);
  window.open('../RequestUrl/openLink.aspx?k=' + es7.k() + '&fld=' + fid + '&r=' + r + '&c=' + f[2] + '&v=' + esEnc(esEnc(JSON.stringify(es7.cells()))), '_blank');
  return false;
}

// The upload frame: its form takes the chosen operation and the chosen field's cell when it is sent.
function esUpFrame(fr) {
  var d = fr.contentWindow.document, form = d.forms[0];
  if (!form || !d.getElementById('ExtraParas')) return;
  form.onsubmit = function () {
    var o = document.getElementById('upFld').value.split('|');
    es7.up = { op: document.getElementById('upOp').value, x: 'u' + new Date().getTime() + '|' + o[1], fid: o[0] };
    d.getElementById('OpType').value = es7.up.op;
    d.getElementById('ExtraParas').value = es7.up.x;
    d.getElementById('hidFldId').value = es7.up.fid;
  };
}
// What FileUploadStatus.aspx answers in the frame: an error, or the stored file, listed with its delete link.
function uploadFeedback(err, no, opType, fileName) {
  if (err) { alert(err); return; }
  var li = document.createElement('li'), a = document.createElement('a'), del = document.createElement('a');
  a.href = '../chart/' + no; a.textContent = opType == 'InsertImage' ? es7.up.x.split('|')[0] : fileName;
  del.href = '#'; del.className = 'del'; del.textContent = '删除'; del.onclick = function () { return esDelFile(del); };
  del.setAttribute('data-op', opType.replace('Insert', 'Delete')); del.setAttribute('data-f', decodeURIComponent(no));
  del.setAttribute('data-x', es7.up.x); del.setAttribute('data-fid', es7.up.fid);
  li.appendChild(a); li.appendChild(document.createTextNode(' ')); li.appendChild(del);
  document.getElementById('files').appendChild(li);
}
function cancelUpload() {}
// Deletes an attachment or picture: the file's name first, then the upload frame's form with the operation and cell.
function esDelFile(a) {
  var form = document.getElementById('upFrame').contentWindow.document.forms[0], body = 'fileName=' + esEnc(a.getAttribute('data-f'));
  var set = { OpType: a.getAttribute('data-op'), ExtraParas: a.getAttribute('data-x'), hidFldId: a.getAttribute('data-fid') };
  for (var i = 0; i < form.elements.length; i++) {
    var e = form.elements[i];
    if (e.type == 'hidden') body += '&' + esEnc(e.name) + '=' + esEnc(e.name in set ? set[e.name] : e.value);
  }
  es7.post('../RequestUrl/FileUploadStatus.aspx?k=' + es7.k(), body, function (o) {
    if (o.isOk) a.parentNode.parentNode.removeChild(a.parentNode); else alert(o.errMsg);
  });
  return false;
}

// Printing: the options dialog calls doPrint, which prints (the sheet last worked in, or all) and records it for a saved case.
function esPrint() { window.open('../Appfunc/prePrintOptions.aspx', 'prePrint', 'width=360,height=240'); }
function doPrint(o) {
  var shs = document.querySelectorAll('fieldset.sheet'), cur = es7.sheet || shs[0];
  for (var i = 0; i < shs.length; i++) if (o.range != 'all' && shs[i] != cur) shs[i].style.display = 'none';
  for (var n = 0; n < o.copies; n++) window.print();
  for (i = 0; i < shs.length; i++) shs[i].style.display = '';
  var rc = es7.tools().getAttribute('data-rc');
  if (rc) es7.post('../RequestUrl/afterPrint.aspx?rcId=' + esEnc(rc), '', function (r) { if (!r.isOk) alert(r.errMsg); });
}
document.addEventListener('focusin', function (e) { var s = e.target.closest && e.target.closest('fieldset.sheet'); if (s) es7.sheet = s; });

// A chart's type menu: getChart.aspx draws it again with that type and the form's cells; the image takes the new file.
function esChart(sel) {
  var img = sel.previousElementSibling.previousElementSibling, p = img.getAttribute('src').split('?')[0];
  if (!sel.value) return;
  es7.post('../RequestUrl/getChart.aspx?k=' + es7.k(), 'p=' + esEnc(p) + '&t=' + esEnc(sel.value) + '&data=' + esEnc(JSON.stringify(es7.cells())), function (o) {
    if (o.isOk) img.src = o.src + '?' + new Date().getTime(); else alert(o.errMsg);
  });
}

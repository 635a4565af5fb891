// The form's script: what main.aspx's boxes, esTools, link fields, add-rows links and Save call.
var es7 = {
  tools: function () { return document.getElementById('esTools'); },
  k: function () { return es7.tools().getAttribute('data-k'); },
  n: 0,
  sheet: null,
  map: function () { return JSON.parse(es7.tools().getAttribute('data-cells')); },
  // The cell {t, r, c, f, q} of the box named f<field> or f<field>_<row> (data-cells: field → f = [t, r, c, auto]; q: t, r, c as parameters).
  cell: function (name, map) {
    var m = /^f(\d+)(?:_(\d+))?$/.exec(name || ''), f = m && (map || es7.map())[m[1]], r = f && f[1] + (m[2] ? m[2] - 1 : 0);
    return f && { t: f[0], r: r, c: f[2], f: f, q: 't=' + f[0] + '&r=' + r + '&c=' + f[2] };
  },
  // The form's cells as [{t,r,c,v,txt}], read from its boxes.
  cells: function () {
    var map = es7.map(), els = document.forms[0].elements, out = [];
    for (var i = 0; i < els.length; i++) {
      var x = es7.cell(els[i].name, map);
      if (x) out.push({ t: x.t, r: x.r, c: x.c, v: els[i].value, txt: els[i].value });
    }
    return out;
  },
  // The box of cell x ({t, r, c}), if the form has one.
  box: function (x) {
    var map = es7.map(), els = document.forms[0].elements;
    for (var id in map) {
      var f = map[id], b = f[0] == x.t && f[2] == x.c && x.r >= f[1] && (els[x.r == f[1] ? 'f' + id : ''] || els['f' + id + '_' + (x.r - f[1] + 1)]);
      if (b) return b;
    }
  },
  // POSTs body and the form's cells (data) to the page ../RequestUrl/<page>.aspx of the book.
  call: function (page, body, done) {
    es7.post('../RequestUrl/' + page + '.aspx?k=' + es7.k(), body + '&data=' + esEnc(JSON.stringify(es7.cells())), done);
  },
  say: function (msg) { alert(String(msg).replace(/<br\s*\/?>/g, '\n').replace(/&nbsp;/g, ' ')); },
  // POSTs body (urlencoded) to url with an xh-id header and hands done the JSON-like answer.
  post: function (url, body, done) {
    var x = new XMLHttpRequest();
    x.open('POST', url);
    x.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    x.setRequestHeader('xh-id', String(++es7.n));
    // getChart and delFile answer their JSON escaped as the inside of a string literal ({\"isOk\":true}).
    x.onload = function () {
      var t = x.responseText, o;
      try { o = new Function('return ' + (/^\{\\"/.test(t) ? JSON.parse('"' + t + '"') : t))(); } catch (e) { }
      done(o || { isOk: false, errMsg: t });
    };
    x.send(body);
  }
};
function esEnc(v) { return encodeURIComponent(v); }

// A link field: openLink.aspx in a new window, with the link's cell, and the form's cells POSTed as v (the page decodes v once more).
function esLink(a, fid) {
  var x = es7.cell(a.previousSibling.name), f = document.createElement('form'), v = document.createElement('input');
  f.method = 'post'; f.target = '_blank'; f.action = '../RequestUrl/openLink.aspx?k=' + es7.k() + '&fld=' + fid + '&r=' + x.r + '&c=' + x.c;
  v.type = 'hidden'; v.name = 'v'; v.value = esEnc(JSON.stringify(es7.cells()));
  f.appendChild(v); document.body.appendChild(f); f.submit(); document.body.removeChild(f);
  return false;
}

// A changed box: requestCal.aspx works out the formulas (auto 1) and fill rules (2, where the field has any) over its cell;
// the cells it answers go back into their boxes.
document.addEventListener('change', function (e) {
  var x = es7.cell(e.target.name);
  if (x) es7.call('requestCal', x.q + '&auto=' + x.f[3], function (o) {
    if (!o.isOk) return es7.say(o.errMsg);
    for (var i = 0, b; i < (o.res || []).length; i++) if ((b = es7.box(o.res[i]))) b.value = o.res[i].v;
  });
});
// Save: verify.aspx checks the cells first; what it reports is shown and the form is not sent.
function esVerify(btn) {
  if (es7.verified) return true;
  es7.call('verify', '', function (o) { if (!o.isOk) return es7.say(o.errMsg); es7.verified = true; btn.click(); });
  return false;
}
// A repeating table's add-rows link: expendForm.aspx adds a row to the book below the table's last, and the table a row of empty boxes.
function esAddRows(a) {
  var tab = a.previousElementSibling, last = tab.rows[tab.rows.length - 1], x = es7.cell(last.querySelector('[name]').name);
  es7.call('expendForm', 'cs=' + x.t + '&cr=' + x.r + '&cc=' + x.c + '&num=1&fillnum=1&flds=', function (o) {
    if (!o.isOk) return es7.say(o.errMsg);
    var row = last.cloneNode(true), n = tab.rows.length, els = row.querySelectorAll('[name]');
    row.cells[0].textContent = n;
    for (var i = 0; i < els.length; i++) { els[i].name = els[i].name.replace(/_\d+$/, '_' + n); els[i].value = ''; }
    last.parentNode.appendChild(row);
  });
  return false;
}
// A dynamic field's picker: ESTable_getStd_forDynamicV1.aspx answers the standard that its rule names for the row (sn: name,
// field; s: 2 a tree), whose picker then opens; none: the value is typed.
function esDyn(btn, fid) {
  var box = btn.previousSibling, x = es7.cell(box.name);
  es7.call('ESTable_getStd_forDynamicV1', 'fid=' + fid + '&' + x.q, function (o) {
    var sn = o.isOk ? o.sn.split(',')[0] : '', p = '&k=' + es7.k() + '&id=' + fid + '&' + x.q + '&f=' + box.name + '&value=' + esEnc(box.value);
    if (!o.isOk) es7.say(o.errMsg);
    else if (sn) window.open(o.s == 2 ? 'popupTree.aspx?treeName=' + esEnc(sn) + p : 'popupList.aspx?name=' + esEnc(sn) + p, 'popup', 'width=420,height=420');
  });
}
// A fingerprint field: getDataForFpMatch.aspx answers the users whose fingerprint it asks for and their templates; the match
// window (ESWeb10/matchFp.aspx) matches a press against them and hands the matched user's id to esFpMatched, into the box.
function esFp(btn) {
  var box = btn.previousSibling;
  es7.call('getDataForFpMatch', es7.cell(box.name).q, function (o) {
    if (!o.isOk) return es7.say(o.errMsg);
    window.sFpTemplates = o.fpData.fpTmps; window.sFpUserIds = o.fpData.users; window.esFpMatched = function (id) { box.value = id; };
    window.open('../ESWeb10/matchFp.aspx', 'matchFp', 'width=360,height=240');
  });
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
  es7.call('getChart', 'p=' + esEnc(p) + '&t=' + esEnc(sel.value), function (o) {
    if (o.isOk) img.src = o.src + '?' + new Date().getTime(); else alert(o.errMsg);
  });
}

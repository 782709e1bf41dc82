/* npa.js - client functions called by the NPA pages' startup scripts (ES5, no libraries). */
(function (window, document) {
  'use strict';

  function el(id) { return document.getElementById(id); }

  function setHidden(id, value) {
    var e = el(id);
    if (e) { e.value = value; }
  }

  function clickEl(id) {
    var e = el(id);
    if (e) { e.click(); return true; }
    return false;
  }

  /* ---- navigation ---- */
  window.FnSessionEnded = function () {
    window.location.href = '/UI_login.aspx';
  };

  window.FnLinkUp = function (url) {
    window.location.href = url;
  };

  /* ---- report windows ----
     Print and Execute open the report with window.open from a startup script, after the
     postback; a popup blocker stops that (no user click), so offer the file as a link instead. */
  var nativeOpen = window.open;
  window.open = function (url) {
    var w = null, box, text, a, btns;
    try { w = nativeOpen.apply(window, arguments); } catch (ignore) { w = null; }
    if (!w && url && document.body) {
      box = msgBox(); text = el('npaMsgText'); btns = el('npaMsgBtns');
      el('npaMsgTitle').textContent = 'Report';
      text.textContent = 'The browser blocked the report window. Open it here: ';
      a = document.createElement('a');
      a.href = url; a.target = '_blank'; a.id = 'npaReportLink';
      a.appendChild(document.createTextNode(String(url).replace(/^.*\//, '')));
      a.onclick = msgHide;
      text.appendChild(a);
      while (btns.firstChild) { btns.removeChild(btns.firstChild); }
      btns.appendChild(document.createElement('button'));
      btns.firstChild.type = 'button'; btns.firstChild.id = 'npaMsgOk';
      btns.firstChild.appendChild(document.createTextNode('OK'));
      btns.firstChild.onclick = msgHide;
      box.style.display = 'block';
      a.focus();
    }
    return w;
  };

  /* ---- processing indicator ---- */
  window.fnOnProcessStart = function () {
    var e = el('sbProcess');
    if (e) { e.textContent = 'Processing...'; }
  };

  window.fnOnProcessEnd = function () {
    var e = el('sbProcess');
    if (e) { e.textContent = ''; }
  };

  /* ---- message box ---- */
  function msgTexts(msgXml) {
    var texts = [], i, nodes, doc;
    try {
      doc = new DOMParser().parseFromString(String(msgXml), 'text/xml');
      if (!doc.getElementsByTagName('parsererror').length) {
        nodes = doc.getElementsByTagName('MSGVALUE');
        for (i = 0; i < nodes.length; i++) { texts.push(nodes[i].textContent); }
        return texts;
      }
    } catch (ignore) { /* fall through to the plain-text fallback */ }
    var re = /<MSGVALUE>([\s\S]*?)<\/MSGVALUE>/gi, m;
    while ((m = re.exec(String(msgXml))) !== null) { texts.push(m[1]); }
    if (!texts.length) { texts.push(String(msgXml).replace(/<[^>]*>/g, '')); }
    return texts;
  }

  function msgBox() {
    var box = el('npaMsgBox');
    if (box) { return box; }
    box = document.createElement('div');
    box.id = 'npaMsgBox';
    box.style.cssText = 'position:fixed;top:30%;left:50%;transform:translateX(-50%);' +
      'min-width:280px;max-width:600px;padding:12px;background:#fff;border:2px solid #335;' +
      'box-shadow:0 2px 10px rgba(0,0,0,.4);z-index:10000;display:none;font:13px Arial,sans-serif;';
    var title = document.createElement('div');
    title.id = 'npaMsgTitle';
    title.style.cssText = 'font-weight:bold;margin-bottom:8px;';
    var text = document.createElement('div');
    text.id = 'npaMsgText';
    text.style.cssText = 'white-space:pre-wrap;margin-bottom:12px;';
    var btns = document.createElement('div');
    btns.id = 'npaMsgBtns';
    btns.style.cssText = 'text-align:right;';
    box.appendChild(title);
    box.appendChild(text);
    box.appendChild(btns);
    document.body.appendChild(box);
    return box;
  }

  /* a modal box covers the page so that nothing else can be posted while it waits */
  function msgShade(show) {
    var s = el('npaMsgShade');
    if (!s && show) {
      s = document.createElement('div');
      s.id = 'npaMsgShade';
      s.style.cssText = 'position:fixed;top:0;left:0;right:0;bottom:0;background:rgba(0,0,0,.15);z-index:9999;';
      document.body.appendChild(s);
    }
    if (s) { s.style.display = show ? 'block' : 'none'; }
  }

  function msgHide() {
    var box = el('npaMsgBox');
    if (box) { box.style.display = 'none'; }
    msgShade(false);
  }

  function msgAnswer(answer) {
    msgHide();
    setHidden('HdnErrMsgvalue', answer);
    clickEl('btnHdnErrMsg');
  }

  function addMsgButton(parent, id, caption, answer) {
    var b = document.createElement('button');
    b.type = 'button';
    b.id = id;
    b.appendChild(document.createTextNode(caption));
    b.style.marginLeft = '6px';
    b.onclick = function () { msgAnswer(answer); };
    parent.appendChild(b);
    return b;
  }

  window.FnDispMsg = function (msgXml, a, b, btnType, title, modal, defFocus, defEvent) {
    var box = msgBox();
    var btns = el('npaMsgBtns');
    el('npaMsgTitle').textContent = title || '';
    el('npaMsgText').textContent = msgTexts(msgXml).join('\n');
    while (btns.firstChild) { btns.removeChild(btns.firstChild); }
    var focusMap = {};
    if (String(btnType || '').toLowerCase() === 'yesno') {
      focusMap.yes = addMsgButton(btns, 'npaMsgYes', 'Yes', 'Y');
      focusMap.no = addMsgButton(btns, 'npaMsgNo', 'No', 'N');
    } else {
      focusMap.ok = addMsgButton(btns, 'npaMsgOk', 'OK', 'N');
    }
    box.style.display = 'block';
    msgShade(!!modal && String(modal) !== 'false');
    var f = focusMap[String(defFocus || '').toLowerCase()] || btns.firstChild;
    if (f) { f.focus(); }
  };

  /* ---- toolbar ---- */
  var TB_CAPTIONS = {
    N: 'Add', M: 'Modify', C: 'Confirm', F: 'Draft', G: 'Get Draft', U: 'Unauthorised',
    A: 'Approve', R: 'Reject', D: 'Delete', H: 'History', V: 'View', P: 'Print',
    E: 'Execute', L: 'Clear', Z: 'Cancel'
  };

  function tbClick(letter) {
    window.fnOnProcessStart();
    setHidden('ToolTxt', letter);
    if ((letter === 'G' || letter === 'H' || letter === 'U') && clickEl('btnGHUHidden')) { return; }
    clickEl('btnToolHidden');
  }

  function toolbarDiv() {
    var div = el('divToolbar');
    if (div) { return div; }
    div = document.createElement('div');
    div.id = 'divToolbar';
    var form = el('Form1') || document.forms[0] || document.body;
    form.insertBefore(div, form.firstChild);
    return div;
  }

  window.objTB = {
    Build: function (scrType) {
      var div = toolbarDiv();
      var tagEl = el('HdnStrTag');
      var tag = tagEl ? String(tagEl.value || '') : '';
      var seen = {}, i, letter, btn;
      while (div.firstChild) { div.removeChild(div.firstChild); }
      for (i = 0; i < tag.length; i++) {
        letter = tag.charAt(i).toUpperCase();
        if (!TB_CAPTIONS.hasOwnProperty(letter) || seen[letter]) { continue; }
        seen[letter] = true;
        btn = document.createElement('button');
        btn.type = 'button';
        btn.id = 'tb_' + letter;
        btn.appendChild(document.createTextNode(TB_CAPTIONS[letter]));
        btn.style.marginRight = '4px';
        btn.onclick = (function (l) { return function () { tbClick(l); }; })(letter);
        div.appendChild(btn);
      }
      this.fnChangeTBBtn(scrType);
    },

    fnChangeTBBtn: function (scrType) {
      var div = el('divToolbar'), tool = el('ToolTxt'), i, b;
      if (!div) { return; }
      var cur = tool ? String(tool.value || '').charAt(0).toUpperCase() : '';
      for (i = 0; i < div.childNodes.length; i++) {
        b = div.childNodes[i];
        var on = (b.id === 'tb_' + cur);
        b.className = on ? 'npaTbActive' : '';
        b.style.fontWeight = on ? 'bold' : '';
      }
    }
  };

  window.FnAfterTBaction = function (scrType) {
    window.objTB.Build(scrType);
  };

  /* ---- task groups ---- */
  function flag(v) {
    v = String(v == null ? '' : v).toLowerCase();
    if (v === 'y' || v === 'true') { return true; }
    if (v === 'n' || v === 'false') { return false; }
    return null;
  }

  window.FnTaskGroupsProp = function (ctlId, enable, visible, readonly, rowhide, clearctl) {
    var c = el(ctlId), tr;
    if (!c) { return; }
    /* the pages send the flags lower-cased: 'y'/'n' (or 'true'/'false'); anything else leaves it */
    enable = flag(enable); visible = flag(visible); readonly = flag(readonly);
    rowhide = flag(rowhide); clearctl = flag(clearctl);
    if (enable !== null) { c.disabled = !enable; }
    if (visible !== null) { c.style.display = visible ? '' : 'none'; }
    if (readonly !== null) { c.readOnly = readonly; }
    if (rowhide !== null) {
      tr = c.parentNode;
      while (tr && tr.nodeName !== 'TR') { tr = tr.parentNode; }
      if (tr) { tr.style.display = rowhide ? 'none' : ''; }
    }
    if (clearctl === true && 'value' in c) { c.value = ''; }
  };

  window.FnExecuteTasks = function (taskName) {
    if (taskName && typeof window[taskName] === 'function') { window[taskName](); }
  };

  /* ---- key fields ---- */
  window.FnKeyLeave = function () {
    window.fnOnProcessStart();
    clickEl('btnHidden');
  };

  /* ---- page load: the toolbar is always there ---- */
  function onLoad() {
    var st = el('HdnScrType');
    window.objTB.Build((st && st.value) ? st.value : 'N');
  }

  if (window.addEventListener) {
    window.addEventListener('load', onLoad, false);
  } else if (window.attachEvent) {
    window.attachEvent('onload', onLoad);
  }
})(window, document);

// GoWeb browser script. It sends the mouse gestures made on a GoView's image to the server
// (by __doPostBack, or with NoPost by image requests to the image page) and shows the view's
// cursors, tooltips, context menus and part infos from its goview_<SafeID> arrays.
var go_ = null;
var goViews = new Object();
var goSeq = 0;
var goMenuShown = null;
var goLeft = 1048576, goRight = 2097152, goMiddle = 4194304;

function goInit(id, uid, sid, noPost, page, obsId, data, noDrag, rc) {
  var img = document.getElementById(id);
  if (!img) return;
  var v = { id: id, uid: uid, sid: sid, noPost: noPost, page: page, obs: obsId, noDrag: noDrag,
            rc: rc, img: img, press: null, timer: null, busy: false, pending: null, changed: false };
  goViews[id] = v;
  img.tabIndex = 0;
  img.ondragstart = function () { return false; };
  img.oncontextmenu = function () { return false; };
  img.onmousedown = function (e) { return goMouseDown(v, e || window.event); };
  img.onmousemove = function (e) { goMouseMove(v, e || window.event); };
  img.onmouseup = function (e) { return goMouseUp(v, e || window.event); };
  img.onwheel = function (e) {
    goSend(v, 'e=wheel&' + goPoint(v, e) + '&d=' + (e.deltaY < 0 ? 120 : -120) + '&m=' + goMods(e));
    e.preventDefault();
  };
  img.onkeydown = function (e) {
    if (e.keyCode == 16 || e.keyCode == 17 || e.keyCode == 18) return true;
    goSend(v, 'e=key&k=' + e.keyCode + '&m=' + goMods(e));
    return false;
  };
  goAfterLoad(id, false);
}

// Called at start and at the end of each view data script the image page returns.
function goAfterLoad(id, loaded) {
  var v = goViews[id];
  if (!v) return;
  v.data = window['goview_' + id] || new Object();
  if (!loaded) return;
  v.busy = false;
  if (v.changed) {
    v.changed = false;
    for (var k in goViews) {
      var w = goViews[k];
      if (w !== v && (w.obs == v.id || v.obs == w.id)) goRefresh(w);
    }
  }
  if (v.pending != null) {
    var args = v.pending;
    v.pending = null;
    goSend(v, args);
  }
}

function goMods(e) {
  return (e.shiftKey ? 1 : 0) + (e.ctrlKey ? 2 : 0) + (e.altKey ? 4 : 0);
}

function goXY(v, e) {
  var r = v.img.getBoundingClientRect();
  return { x: Math.round(e.clientX - r.left), y: Math.round(e.clientY - r.top) };
}

function goPoint(v, e) {
  var p = goXY(v, e);
  return 'x=' + p.x + '&y=' + p.y;
}

// The value of the first search record holding (x, y): undefined when none does.
function goFind(arr, x, y) {
  if (!arr) return undefined;
  var i = 0;
  while (i < arr.length) {
    if (arr[i] == 0) {
      if (x >= arr[i + 1] && y >= arr[i + 2] && x < arr[i + 1] + arr[i + 3] && y < arr[i + 2] + arr[i + 4]) return arr[i + 5];
      i += 6;
    } else {
      var val = arr[i + 1], hw = arr[i + 6], n = arr[i + 8], pts = i + 10;
      if (x >= arr[i + 2] - hw && y >= arr[i + 3] - hw && x <= arr[i + 2] + arr[i + 4] + hw && y <= arr[i + 3] + arr[i + 5] + hw) {
        for (var j = 0; j < n - 1; j++) {
          if (goSegDist(x, y, arr[pts + 2 * j], arr[pts + 2 * j + 1], arr[pts + 2 * j + 2], arr[pts + 2 * j + 3]) <= hw) return val;
        }
      }
      i = pts + 2 * n;
    }
  }
  return undefined;
}

function goSegDist(x, y, x1, y1, x2, y2) {
  var dx = x2 - x1, dy = y2 - y1, l = dx * dx + dy * dy, t = 0;
  if (l > 0) t = Math.max(0, Math.min(1, ((x - x1) * dx + (y - y1) * dy) / l));
  var px = x1 + t * dx - x, py = y1 + t * dy - y;
  return Math.sqrt(px * px + py * py);
}

function goMouseDown(v, e) {
  goHideMenu();
  if (v.img.focus) v.img.focus();
  var p = goXY(v, e);
  v.press = { x: p.x, y: p.y, b: (e.button == 2 ? goRight : (e.button == 1 ? goMiddle : goLeft)), m: goMods(e), drag: false };
  return false;
}

function goMouseMove(v, e) {
  var p = goXY(v, e), d = v.data;
  if (v.press) {
    if (Math.abs(p.x - v.press.x) > 2 || Math.abs(p.y - v.press.y) > 2) v.press.drag = true;
    if (v.press.drag) goDragBox(v, p);
    return;
  }
  var c = goFind(d.Cursors, p.x, p.y);
  v.img.style.cursor = c ? c : 'default';
  var t = goFind(d.ToolTips, p.x, p.y);
  v.img.title = (t != null) ? t : (d.ToolTipDefault || '');
}

function goDragBox(v, p) {
  if (!v.box) {
    v.box = document.createElement('div');
    v.box.className = 'goDragBox';
    document.body.appendChild(v.box);
  }
  var r = v.img.getBoundingClientRect();
  var sx = window.pageXOffset || 0, sy = window.pageYOffset || 0;
  v.box.style.left = (r.left + sx + Math.min(p.x, v.press.x)) + 'px';
  v.box.style.top = (r.top + sy + Math.min(p.y, v.press.y)) + 'px';
  v.box.style.width = Math.abs(p.x - v.press.x) + 'px';
  v.box.style.height = Math.abs(p.y - v.press.y) + 'px';
  v.box.style.display = 'block';
}

function goMouseUp(v, e) {
  var s = v.press;
  v.press = null;
  if (v.box) v.box.style.display = 'none';
  if (!s) return false;
  var p = goXY(v, e);
  var args = 'e=click&sx=' + s.x + '&sy=' + s.y + '&x=' + p.x + '&y=' + p.y + '&b=' + s.b + '&m=' + s.m;
  if (s.b == goRight) {
    if (!goShowMenu(v, p, e)) goSend(v, args);
    return false;
  }
  if (s.drag) {
    goSend(v, args);
    return false;
  }
  var dbl = (e.detail >= 2);
  if (v.timer) { clearTimeout(v.timer); v.timer = null; }
  if (!goInfoClick(v, p, dbl ? 'DoubleClick' : 'SingleClick')) return false;
  if (dbl) {
    goSend(v, args + '&dbl=1');
  } else {
    // a second click may follow: a double click replaces the single one
    v.timer = setTimeout(function () { v.timer = null; goSend(v, args); }, 250);
  }
  return false;
}

// A part info's click action (or the view's default) names a client function called with
// (info, view id, x, y); a false result keeps the click from the server.
function goInfoClick(v, p, kind) {
  var d = v.data, info = null, idx = goFind(d.Infos, p.x, p.y);
  if (idx != null && d.InfoDefs) info = d.InfoDefs[idx];
  var act = info ? (info[kind] || d[kind + 'Default']) : (kind == 'SingleClick' && d.NoClick ? d.NoClick : d[kind + 'Default']);
  if (act && typeof window[act] == 'function') return window[act](info, v.id, p.x, p.y) !== false;
  return true;
}

function goSend(v, args) {
  if (!v.noPost) {
    __doPostBack(v.uid, args);
    return;
  }
  if (v.busy) {
    v.pending = args;
    return;
  }
  v.busy = true;
  v.changed = true;
  goLoad(v, v.page + '?GoView=' + encodeURIComponent(v.sid) + '&go=1&' + args + '&r=' + (++goSeq));
}

// Reloads a view's image and data without an event (an overview or its observed view).
function goRefresh(w) {
  if (w.busy) return;
  w.busy = true;
  goLoad(w, w.page + '?GoView=' + encodeURIComponent(w.sid) + '&r=' + (++goSeq));
}

// The image request stores the view's data in the session; the data script then ends with
// goAfterLoad(id, true).
function goLoad(v, url) {
  v.img.onload = v.img.onerror = function () {
    v.img.onload = v.img.onerror = null;
    var s = document.createElement('script');
    s.type = 'text/javascript';
    s.src = v.page + '?GoViewData=' + encodeURIComponent(v.sid) + '&r=' + (++goSeq);
    document.body.appendChild(s);
  };
  v.img.src = url;
}

function goShowMenu(v, p, e) {
  var d = v.data;
  if (!d.MenuDefs) return false;
  var idx = goFind(d.Menus, p.x, p.y);
  if (idx == null || idx === '') idx = d.MenuDefault;
  if (idx == null || idx === '') return false;
  var def = d.MenuDefs[idx];
  if (!def) return false;
  var m;
  if (typeof def == 'string') {
    m = document.getElementById(def);
    if (!m) return false;
  } else {
    m = document.createElement('div');
    m.className = 'goMenu';
    for (var i = 1; i < def.length; i++) {
      var it = def[i], f = it[1];
      if (!(f & 1)) continue;
      var item = document.createElement('div');
      item.className = (f & 2) ? 'goMenuItem' : 'goMenuItem goMenuDisabled';
      item.appendChild(document.createTextNode(((f & 4) ? '\u2713 ' : '') + it[0]));
      if (f & 2) item.onmousedown = goMenuHandler(v, p, it);
      m.appendChild(item);
    }
    document.body.appendChild(m);
    m.goCreated = true;
  }
  m.style.position = 'absolute';
  m.style.left = (e.pageX) + 'px';
  m.style.top = (e.pageY) + 'px';
  m.style.display = 'block';
  goMenuShown = m;
  return true;
}

function goMenuHandler(v, p, it) {
  return function (ev) {
    goHideMenu();
    if (it[1] & 8) goSend(v, 'e=evt&n=' + encodeURIComponent(it[2]) + '&x=' + p.x + '&y=' + p.y);
    else if (it[2]) eval(it[2]);
    if (ev && ev.stopPropagation) ev.stopPropagation();
    return false;
  };
}

function goHideMenu() {
  var m = goMenuShown;
  goMenuShown = null;
  if (!m) return;
  if (m.goCreated) m.parentNode.removeChild(m);
  else m.style.display = 'none';
}

if (document.addEventListener) {
  document.addEventListener('mousedown', function (e) {
    if (goMenuShown && !goMenuShown.contains(e.target)) goHideMenu();
  }, false);
  document.addEventListener('mouseup', function (e) {
    for (var k in goViews) {
      var v = goViews[k];
      if (v.press && e.target !== v.img) { v.press = null; if (v.box) v.box.style.display = 'none'; }
    }
  }, false);
}

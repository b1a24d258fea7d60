// BusyBox client: shows and hides the overlays rendered by the BusyBox control.
var BusyBox = (function () {
    var boxes = {};
    var margin = 10;
    var easings = {
        easenone: function (t) { return t; },
        easein: function (t) { return t * t; },
        easeout: function (t) { return t * (2 - t); },
        easeboth: function (t) { return t < 0.5 ? 2 * t * t : -1 + (4 - 2 * t) * t; },
        backin: function (t) { var s = 1.70158; return t * t * ((s + 1) * t - s); },
        backout: function (t) { var s = 1.70158; t -= 1; return t * t * ((s + 1) * t + s) + 1; },
        backboth: function (t) {
            var s = 1.70158 * 1.525;
            t *= 2;
            if (t < 1) { return 0.5 * (t * t * ((s + 1) * t - s)); }
            t -= 2;
            return 0.5 * (t * t * ((s + 1) * t + s) + 2);
        }
    };

    function on(target, name, handler) {
        if (target.addEventListener) { target.addEventListener(name, handler, false); }
        else if (target.attachEvent) { target.attachEvent('on' + name, handler); }
    }

    function viewport() {
        var d = document.documentElement;
        return { w: window.innerWidth || d.clientWidth, h: window.innerHeight || d.clientHeight };
    }

    // Places the box for its Positioning; returns the edge it slides in from, if any.
    function place(b, e) {
        var s = e.style, v = viewport();
        s.left = s.top = s.right = s.bottom = '';
        s.width = s.height = '';
        switch (b.pos) {
            case 'lefttop': s.left = margin + 'px'; s.top = margin + 'px'; return null;
            case 'righttop': s.right = margin + 'px'; s.top = margin + 'px'; return null;
            case 'leftbottom': s.left = margin + 'px'; s.bottom = margin + 'px'; return null;
            case 'rightbottom': s.right = margin + 'px'; s.bottom = margin + 'px'; return null;
            case 'dock':
                s.boxSizing = 'border-box';
                if (b.dock == 'left' || b.dock == 'right') { s.top = '0px'; s.height = '100%'; s[b.dock] = '0px'; }
                else { s.left = '0px'; s.width = '100%'; s[b.dock] = '0px'; }
                return b.dock;
            default:
                s.left = Math.max(0, Math.round((v.w - e.offsetWidth) / 2)) + 'px';
                s.top = Math.max(0, Math.round((v.h - e.offsetHeight) / 2)) + 'px';
                return null;
        }
    }

    function animate(b, e, edge) {
        var start = new Date().getTime(), duration = 400;
        if (b.timer) { clearInterval(b.timer); }
        function step() {
            var t = Math.min(1, (new Date().getTime() - start) / duration), k = b.ease(t);
            e.style.opacity = Math.max(0, Math.min(1, k));
            if (edge) {
                var size = (edge == 'left' || edge == 'right') ? e.offsetWidth : e.offsetHeight;
                e.style[edge] = Math.round((k - 1) * size) + 'px';
            }
            if (t >= 1) { clearInterval(b.timer); b.timer = null; }
        }
        step();
        b.timer = setInterval(step, 20);
    }

    function Show(id) {
        var b = boxes[id], e = document.getElementById(id);
        if (!b || !e) { return; }
        e.style.display = 'block';
        animate(b, e, place(b, e));
    }

    function Hide(id) {
        var b = boxes[id], e = document.getElementById(id);
        if (!e) { return; }
        if (b && b.timer) { clearInterval(b.timer); b.timer = null; }
        e.style.display = 'none';
    }

    function Create(id, pos, dock, ease, behavior) {
        var b = { id: id, pos: pos, dock: dock == 'auto' ? 'top' : dock, ease: easings[ease] || easings.easeout, timer: null };
        boxes[id] = b;
        switch (behavior) {
            case 'onleavingpage':
                on(window, 'beforeunload', function () { Show(id); });
                break;
            case 'onpostbackonly':
                for (var i = 0; i < document.forms.length; i++) { on(document.forms[i], 'submit', function () { Show(id); }); }
                if (typeof window.__doPostBack == 'function') {
                    var doPostBack = window.__doPostBack;
                    window.__doPostBack = function (target, argument) { Show(id); return doPostBack(target, argument); };
                }
                break;
            case 'onload':
                var e = document.getElementById(id);
                if (e) { place(b, e); }
                on(window, 'load', function () { Hide(id); });
                break;
        }
        // A page shown again from the back/forward cache must not keep the box up.
        on(window, 'pageshow', function (ev) { if (ev.persisted) { Hide(id); } });
    }

    return { Create: Create, Show: Show, Hide: Hide };
})();

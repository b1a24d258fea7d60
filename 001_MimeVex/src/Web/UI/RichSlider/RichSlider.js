// RichSlider client: one script for the Ie, Mozilla and Konqueror markup.
// Reads the settings from the <id>_outer span, places the thumb (<id>_slider) on the track
// (<id>_div), lets it be dragged, and writes the value to the hidden input <id>.
var RichSliderClient = (function () {
    function el(id) { return document.getElementById(id); }
    function num(o, n) { var v = parseFloat(o.getAttribute(n)); return isNaN(v) ? 0 : v; }
    function decimals(x) { var s = String(x), i = s.indexOf('.'); return i < 0 ? 0 : s.length - i - 1; }
    function len(e, hor) { return e ? (hor ? e.offsetWidth : e.offsetHeight) : 0; }

    function Slider(id) {
        var o = el(id + '_outer');
        this.id = id;
        this.track = el(id + '_div');
        this.thumb = el(id + '_slider');
        this.input = el(id);
        this.label = el(id + '_label');
        this.startImg = el(id + '_startImage');
        this.endImg = el(id + '_endImage');
        this.start = num(o, 'StartValue');
        this.end = num(o, 'EndValue');
        this.small = num(o, 'SmallChange');
        this.large = num(o, 'LargeChange');
        this.limit = num(o, 'Limit');
        this.hor = o.getAttribute('Orientation') != 'vertical';
        this.center = o.getAttribute('WidthAlignment') == 'center';
        this.enabled = o.getAttribute('Enabled') == 'true';
        this.postBack = o.getAttribute('AutoPostBack');
        this.dec = Math.max(decimals(this.start), decimals(this.small));
        this.value = this.snap(parseFloat(this.input.value));
        this.layout();
        this.place();
        this.thumb.style.visibility = 'visible';
        this.attach();
    }

    Slider.prototype.snap = function (v) {
        if (isNaN(v)) { v = this.start; }
        if (this.small > 0) { v = this.start + Math.round((v - this.start) / this.small) * this.small; }
        if (this.limit > 0 && v > this.limit) { v = this.limit; }
        if (v < this.start) { v = this.start; }
        if (v > this.end) { v = this.end; }
        return parseFloat(v.toFixed(this.dec));
    };

    // The track holds the start and end images in the Konqueror markup: pin them to its ends
    // and give the track enough thickness for the images and the thumb.
    Slider.prototype.layout = function () {
        var t = this.track, hor = this.hor, thick = Math.max(len(this.thumb, !hor), len(this.startImg, !hor), len(this.endImg, !hor));
        if (len(t, !hor) < thick && (this.startImg || this.endImg)) {
            if (hor) { t.style.height = thick + 'px'; } else { t.style.width = thick + 'px'; }
        }
        if (!hor && t.offsetHeight < 2 * len(this.thumb, false)) {
            var h = t.parentNode ? t.parentNode.clientHeight : 0;
            t.style.height = (h > 2 * len(this.thumb, false) ? h : 100) + 'px';
        }
        if (this.endImg) {
            if (hor) { this.endImg.style.left = (t.clientWidth - this.endImg.offsetWidth) + 'px'; }
            else { this.endImg.style.top = (t.clientHeight - this.endImg.offsetHeight) + 'px'; }
        }
        if (this.startImg) { this.startImg.style.left = '0px'; this.startImg.style.top = '0px'; }
    };

    // a0..a1 is the part of the track the value runs along: left to right, or bottom to top as
    // the vertical renderers label it (end label above the track).
    Slider.prototype.span = function () {
        var L = this.hor ? this.track.clientWidth : this.track.clientHeight;
        var a0 = len(this.startImg, this.hor), a1 = L - len(this.endImg, this.hor);
        var T = len(this.thumb, this.hor);
        return this.center ? { from: a0, size: a1 - a0, T: T, off: -T / 2 } : { from: a0, size: a1 - a0 - T, T: T, off: 0 };
    };

    Slider.prototype.place = function () {
        var s = this.span(), f = (this.hor ? this.value - this.start : this.end - this.value) / (this.end - this.start);
        var p = Math.round(s.from + f * s.size + s.off) + 'px';
        var cross = this.hor ? this.track.clientHeight - this.thumb.offsetHeight : this.track.clientWidth - this.thumb.offsetWidth;
        if (this.hor) { this.thumb.style.left = p; this.thumb.style.top = Math.round(cross / 2) + 'px'; }
        else { this.thumb.style.top = p; this.thumb.style.left = Math.round(cross / 2) + 'px'; }
    };

    Slider.prototype.valueAt = function (clientX, clientY) {
        var r = this.track.getBoundingClientRect(), s = this.span();
        var p = this.hor ? clientX - r.left : clientY - r.top;
        var f = this.center ? (p - s.from) / s.size : (p - s.T / 2 - s.from) / s.size;
        f = Math.max(0, Math.min(1, this.hor ? f : 1 - f));
        return this.snap(this.start + f * (this.end - this.start));
    };

    Slider.prototype.show = function (v) {
        this.value = v;
        this.input.value = v.toFixed(this.dec);
        if (this.label) { this.label.innerHTML = this.input.value; }
        this.place();
    };

    Slider.prototype.commit = function (old) {
        if (this.value == old) { return; }
        var ch = window[this.id + '_ch'];
        if (ch) { for (var i = 0; i < ch.length; i++) { ch[i](this.id, this.value); } }
        if (this.postBack) { eval(this.postBack); }
    };

    Slider.prototype.attach = function () {
        var me = this;
        if (!this.enabled) { return; }
        this.thumb.onmousedown = function (e) {
            e = e || window.event;
            var old = me.value;
            document.onmousemove = function (m) { m = m || window.event; me.show(me.valueAt(m.clientX, m.clientY)); return false; };
            document.onmouseup = function () { document.onmousemove = null; document.onmouseup = null; me.commit(old); };
            if (e.preventDefault) { e.preventDefault(); }
            if (e.stopPropagation) { e.stopPropagation(); }
            return false;
        };
        this.thumb.ondragstart = function () { return false; };
        // A click on the track moves the value one large step towards the click.
        this.track.onmousedown = function (e) {
            e = e || window.event;
            var target = me.valueAt(e.clientX, e.clientY), old = me.value, step = me.large > 0 ? me.large : me.small;
            var v = target > old ? Math.min(target, old + step) : Math.max(target, old - step);
            me.show(me.snap(v));
            me.commit(old);
            return false;
        };
    };

    var sliders = {};
    function init() {
        if (typeof RichSliders == 'undefined') { return; }
        for (var i = 0; i < RichSliders.length; i++) {
            if (!sliders[RichSliders[i]] && el(RichSliders[i] + '_outer')) { sliders[RichSliders[i]] = new Slider(RichSliders[i]); }
        }
    }
    if (window.addEventListener) { window.addEventListener('load', init, false); }
    else if (window.attachEvent) { window.attachEvent('onload', init); }
    return { init: init, get: function (id) { return sliders[id]; } };
})();

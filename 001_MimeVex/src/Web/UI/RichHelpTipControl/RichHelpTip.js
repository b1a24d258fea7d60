// Client side of RichHelpTip, inlined once per page. The server writes each tip as a hidden div
// <ClientID>_Content whose attributes type (Popup, Window or Div), Width, Height (px) and scroll
// (yes/no) say how to show it, and calls showPopup from the show button, from the control to help
// (focus, blur, F1) or from the startup script after an AutoPostBack.

// The open popup; the tip's close control calls parent.popup.hide().
var popup = null;

function showPopup(clientId, contentId, cssUrl, title, features, autoHeight, offsetX, offsetY, evt, margin) {
    var div = document.getElementById(contentId);
    if (div == null) {
        return false;
    }
    if (evt == 'blur') {
        rhtHide(div);
        return false;
    }
    var type = div.getAttribute('type') || 'Div';
    var width = parseInt(div.getAttribute('Width'), 10) || 100;
    var height = parseInt(div.getAttribute('Height'), 10) || 100;
    var scroll = div.getAttribute('scroll') == 'yes';
    // Opera gets the display settings as page globals named after the control.
    if (typeof window[clientId + 'displayType'] != 'undefined') {
        type = window[clientId + 'displayType'];
        width = parseInt(window[clientId + 'displayWidth'], 10) || width;
        height = parseInt(window[clientId + 'displayHeight'], 10) || height;
    }
    offsetX = offsetX || 0;
    offsetY = offsetY || 0;
    margin = margin || 0;
    var anchor = rhtAnchor(clientId, evt);

    if (type == 'Window') {
        var f = features ? features + ',' : '';
        f += 'width=' + width + ',height=' + height + (scroll ? ',scrollbars=yes' : '');
        var w = window.open('', clientId.replace(/\W/g, '_') + '_Window', f);
        if (w) {
            w.document.open();
            w.document.write('<html><head><title>' + title + '</title>' +
                (cssUrl ? '<link rel="stylesheet" type="text/css" href="' + cssUrl + '"/>' : '') +
                '</head><body>' + div.innerHTML + '</body></html>');
            w.document.close();
            w.focus();
        }
        return false;
    }

    if (popup != null) {
        popup.hide();
    }
    var pos = rhtPosition(anchor);
    var x = pos.x + pos.w + margin + offsetX;
    var y = pos.y + offsetY;

    if (type == 'Popup' && window.createPopup) {
        var p = window.createPopup();
        if (cssUrl) {
            p.document.createStyleSheet(cssUrl);
        }
        p.document.body.innerHTML = div.innerHTML;
        p.document.body.style.overflow = scroll ? 'auto' : 'hidden';
        p.show(x, y, width, height, document.body);
        if (autoHeight) {
            p.show(x, y, width, p.document.body.scrollHeight, document.body);
        }
        popup = p;
        return false;
    }

    // Div, and Popup where the browser has no createPopup: the div is shown in the page.
    div.style.position = 'absolute';
    div.style.left = x + 'px';
    div.style.top = y + 'px';
    div.style.width = width + 'px';
    div.style.height = autoHeight ? 'auto' : height + 'px';
    div.style.overflow = autoHeight ? 'visible' : (scroll ? 'auto' : 'hidden');
    div.style.display = 'block';
    if (type == 'Popup') {
        popup = {
            element: div,
            hide: function () {
                div.style.display = 'none';
                popup = null;
            }
        };
    }
    return false;
}

// Hides a tip shown in the page.
function rhtHide(div) {
    if (popup != null && (popup.element == div || !popup.element)) {
        popup.hide();
    }
    div.style.display = 'none';
}

// The element the tip is shown next to: the one that raised the event, the focused control,
// or else the show button.
function rhtAnchor(clientId, evt) {
    var e = window.event;
    if (e && e.target && e.target.nodeType == 1) {
        return e.target;
    }
    if (e && e.srcElement) {
        return e.srcElement;
    }
    if (evt == 'focus' && document.activeElement) {
        return document.activeElement;
    }
    return document.getElementById(clientId + '_show') || document.body;
}

// Page position and width of an element.
function rhtPosition(el) {
    var r = el.getBoundingClientRect();
    var sx = window.pageXOffset || document.documentElement.scrollLeft || 0;
    var sy = window.pageYOffset || document.documentElement.scrollTop || 0;
    return { x: r.left + sx, y: r.top + sy, w: r.width || 0 };
}

// Posts the reader's answer ('true' or 'false') back to the control.
function postFeedback(value, clientId) {
    document.getElementById(clientId + '_Data').value = value;
    document.forms[0].submit();
}

// F1 on a control that carries an onhelp handler runs that handler in browsers that have no
// help event, and the browser's own F1 help is cancelled.
(function () {
    function onKey(e) {
        e = e || window.event;
        if (e.keyCode != 112) {
            return;
        }
        var el = e.target || e.srcElement;
        while (el && el.getAttribute && !el.getAttribute('onhelp')) {
            el = el.parentNode;
        }
        if (!el || !el.getAttribute) {
            return;
        }
        if ('onhelp' in el && typeof el.onhelp == 'function') {
            return;
        }
        new Function('event', el.getAttribute('onhelp')).call(el, e);
        if (e.preventDefault) {
            e.preventDefault();
        }
        e.returnValue = false;
    }
    if (document.addEventListener) {
        document.addEventListener('keydown', onKey, false);
    }
})();

// Client half of the inline spell checker (RapidSpellWInline, RapidSpellWInlineTextBox).
// The page creates one SpellChecker per checked box and appends it to rsw_scs; a check sends the
// text and the control's settings to the RapidSpellWInlineHelper page, whose answer is the text
// with each error in a <span class=rs_err_hl>; that text is laid over the box and each error
// opens a menu of suggestions.

var rsw_scs = [];
var rsw_aux_oninit_handlers = [];
var rsw_config = [];
var rsw_rs_styleURL = '';
var rsw_activeChecker = null;
var rsw_menu = null;
var rsw_initDone = false;

// The Standard text box interface (the server writes the same class for the launchers).
function RSStandardInterface(tbElementName) {
    this.tbName = tbElementName;
    this.getElement = function () {
        var e = document.getElementById(this.tbName);
        if (e == null && this.tbName.indexOf('.') > 0) {
            var p = this.tbName.split('.');
            if (document.forms[p[0]]) e = document.forms[p[0]].elements[p[1]];
        }
        return e;
    };
    this.getText = function () { return this.getElement().value; };
    this.setText = function (t) { this.getElement().value = t; };
}

function rsw__init() {
    if (rsw_initDone) return;
    rsw_initDone = true;
    for (var i = 0; i < rsw_config.length; i++) rsw_setUpIframeBox(rsw_config[i]);
    for (var j = 0; j < rsw_aux_oninit_handlers.length; j++) eval(rsw_aux_oninit_handlers[j]);
}

// ---- RapidSpellWInlineTextBox: an editable iframe standing in for the hidden real box ----

function rsw_configValue(cfg, key) {
    for (var i = 0; i < cfg.keys.length; i++) if (cfg.keys[i] == key) return cfg.values[i];
    return null;
}

function rsw_setUpIframeBox(cfg) {
    var iframe = document.getElementById(rsw_configValue(cfg, 'elementID'));
    if (iframe == null) return;
    var tb = document.getElementById(iframe.id.substring(0, iframe.id.length - 3));
    var ifDoc = iframe.contentDocument || iframe.contentWindow.document;
    ifDoc.open();
    ifDoc.write('<html><head>' + (rsw_rs_styleURL != '' ? '<link rel="stylesheet" type="text/css" href="' + rsw_rs_styleURL + '">' : '') +
        '</head><body></body></html>');
    ifDoc.close();
    for (var i = 0; i < cfg.keys.length; i++) {
        var k = cfg.keys[i];
        if (k.indexOf('ifDoc.') == 0 || k.indexOf('iframe.') == 0) {
            try { eval(k + ' = ' + cfg.values[i]); } catch (e) { }
        }
    }
    var enabled = rsw_configValue(cfg, 'enabled');
    var multiline = rsw_configValue(cfg, 'multiline');
    var maxlength = parseInt(rsw_configValue(cfg, 'maxlength'), 10);
    ifDoc.body.contentEditable = enabled ? 'true' : 'false';
    ifDoc.body.textContent = tb ? tb.value : '';
    iframe.rsw_box = tb;
    var last = tb ? tb.value : '';
    var toBox = function () {
        if (!tb) return;
        tb.value = rsw_editableText(ifDoc.body);
        last = tb.value;
    };
    ifDoc.addEventListener('keydown', function (ev) {
        if (ev.keyCode == 13) {
            if (!multiline) { ev.preventDefault(); return; }
            ev.preventDefault();
            ifDoc.execCommand('insertText', false, '\n');
        }
        if (maxlength > 0 && ev.key && ev.key.length == 1 && !ev.ctrlKey && rsw_editableText(ifDoc.body).length >= maxlength) ev.preventDefault();
    });
    ifDoc.addEventListener('input', toBox);
    ifDoc.addEventListener('keyup', toBox);
    ifDoc.addEventListener('blur', toBox);
    if (tb && tb.form) tb.form.addEventListener('submit', toBox);
    // The real box may be changed by script (a spell check's result): show its new text.
    window.setInterval(function () {
        if (tb && tb.value != last) { ifDoc.body.textContent = tb.value; last = tb.value; }
    }, 250);
}

function rsw_editableText(body) {
    var t = '';
    for (var n = body.firstChild; n != null; n = n.nextSibling) {
        if (n.nodeType == 3) t += n.nodeValue;
        else if (n.nodeName == 'BR') t += '\n';
        else if (n.nodeName == 'DIV' || n.nodeName == 'P') t += (t.length > 0 ? '\n' : '') + rsw_editableText(n);
        else t += rsw_editableText(n);
    }
    return t;
}

// ---- SpellChecker: one per inline-checked box ----

function SpellChecker(textBoxID) {
    this.textBoxID = textBoxID;
    this.state = 'edit';
    this.config = { keys: [], values: [] };
    this.rapidSpellWebPage = '';
    this.buttonID = '';
    this.showNoSpellingErrorsMesg = true;
    this.noSuggestionsText = 'No suggestions';
    this.ignoreAllText = 'Ignore All';
    this.addText = 'Add';
    this.editText = 'Edit...';
    this.changeAllText = 'All';
    this.showChangeAllItem = false;
    this.removeDuplicateText = 'Remove duplicate word';
    this.buttonTextSpellChecking = 'Checking...';
    this.buttonTextSpellMode = 'Resume Editing';
    this.buttonText = 'Spell Check';
    this.noSpellingErrorsText = 'No Spelling Errors In Text.';
    this.responseTimeout = '20';
    this.responseTimeoutMessage = 'The server has failed to respond.';
    this.changeButtonTextWithState = true;
    this.showAddMenuItem = false;
    this.hasRunFieldID = null;
    this.doubleClickSwitchesMode = true;
    this.useXMLHTTP = true;
    this.ignoreXML = false;
    this.finishedListener = null;
    this.enterStaticSpellCheckListener = null;
    this.leaveStaticSpellCheckListener = null;
    this.tbInterface = null;
    this.ignoreAllWords = [];
    this.overlay = null;
    this.timer = null;

    this.OnSpellButtonClicked = function () {
        if (this.state == 'overlay') this.resumeEditing();
        else if (this.state == 'edit') this.check();
    };

    this.configValue = function (key) { return rsw_configValue(this.config, key); };

    this.setState = function (state, buttonState) {
        this.state = state;
        if (this.changeButtonTextWithState && typeof (rsw_inline_button_OnStateChanged) == 'function')
            rsw_inline_button_OnStateChanged(buttonState, this.buttonID, this.buttonTextSpellChecking, this.buttonTextSpellMode, this.buttonText);
    };

    this.callListener = function (name, arg) {
        if (name != null && name != '' && typeof (window[name]) == 'function') window[name](arg);
    };

    this.requestFields = function (resp) {
        var f = { textToCheck: this.tbInterface.getText(), IAW: this.ignoreAllWords.join('|'), resp: resp };
        for (var i = 0; i < this.config.keys.length; i++) f[this.config.keys[i]] = this.config.values[i];
        return f;
    };

    this.check = function () {
        if (this.hasRunFieldID != null && document.getElementById(this.hasRunFieldID))
            document.getElementById(this.hasRunFieldID).value = 'true';
        this.setState('checking', 'TRANSITION-CHECKING');
        rsw_activeChecker = this;
        var me = this;
        this.timer = window.setTimeout(function () {
            if (me.state == 'checking') { alert(me.responseTimeoutMessage); me.setState('edit', 'EDITING'); }
        }, parseInt(this.responseTimeout, 10) * 1000);
        if (this.useXMLHTTP && window.XMLHttpRequest) {
            rsw_post(this.rapidSpellWebPage, this.requestFields('xml'), function (text) { me.onXmlAnswer(text); });
        } else {
            rsw_postForm(this.rapidSpellWebPage, this.requestFields('iframe'));
        }
    };

    this.onXmlAnswer = function (text) {
        var m = /<div id='resultContent'>([\s\S]*)<\/div><div id='numberOfErrors'>(\d+)<\/div>/.exec(text);
        if (m) { this.onResult(m[1], parseInt(m[2], 10)); return; }
        var e = /<div id='errorContent'>([\s\S]*?)<\/div>/.exec(text);
        alert(e ? e[1] : text);
        this.onResult('', 0);
    };

    this.onResult = function (html, errors) {
        if (this.timer) { window.clearTimeout(this.timer); this.timer = null; }
        if (this.state != 'checking') return;
        if (errors == 0) {
            this.setState('edit', 'EDITING');
            if (html != '' && this.showNoSpellingErrorsMesg) alert(this.noSpellingErrorsText);
            this.callListener(this.finishedListener, true);
            return;
        }
        this.showOverlay(html);
        this.setState('overlay', 'CHECKING');
        this.callListener(this.enterStaticSpellCheckListener, this.textBoxID);
    };

    // The element the overlay covers: the box, or the iframe standing in for it.
    this.shownElement = function () {
        var ifr = document.getElementById(this.textBoxID + '_IF');
        return ifr != null ? ifr : document.getElementById(this.textBoxID);
    };

    this.showOverlay = function (html) {
        var box = this.shownElement();
        var o = document.getElementById(this.textBoxID + '_D');
        if (o == null) {
            o = document.createElement('div');
            o.id = this.textBoxID + '_D';
            o.className = 'oldBrowserBox';
            document.body.appendChild(o);
        }
        var r = box.getBoundingClientRect();
        o.style.position = 'absolute';
        o.style.left = (r.left + window.pageXOffset) + 'px';
        o.style.top = (r.top + window.pageYOffset) + 'px';
        o.style.width = r.width + 'px';
        o.style.height = r.height + 'px';
        o.style.display = 'block';
        o.innerHTML = html;
        o.rsw_checker = this;
        var me = this;
        o.ondblclick = function (ev) {
            var t = ev.target || ev.srcElement;
            if (me.doubleClickSwitchesMode && t.className != 'rs_err_hl') me.resumeEditing();
        };
        box.style.visibility = 'hidden';
        this.overlay = o;
    };

    this.overlayText = function () {
        var c = this.overlay.cloneNode(true);
        var spans = c.getElementsByTagName('span');
        for (var i = spans.length - 1; i >= 0; i--) {
            if (spans[i].className == 'rs_err_hl') {
                var s = spans[i];
                while (s.firstChild) s.parentNode.insertBefore(s.firstChild, s);
                s.parentNode.removeChild(s);
            }
        }
        return this.ignoreXML ? c.innerHTML : c.textContent;
    };

    this.resumeEditing = function () {
        if (this.state != 'overlay') return;
        rsw_hideCM();
        this.tbInterface.setText(this.overlayText());
        this.overlay.style.display = 'none';
        this.overlay.innerHTML = '';
        this.shownElement().style.visibility = 'visible';
        this.setState('edit', 'EDITING');
        this.callListener(this.leaveStaticSpellCheckListener, this.textBoxID);
        this.callListener(this.finishedListener, true);
    };

    // Replaces an error mark by text; resumes editing once no mark is left.
    this.replaceError = function (span, text) {
        span.parentNode.replaceChild(document.createTextNode(text), span);
        this.afterChange();
    };

    this.afterChange = function () {
        rsw_hideCM();
        var left = 0, spans = this.overlay.getElementsByTagName('span');
        for (var i = 0; i < spans.length; i++) if (spans[i].className == 'rs_err_hl') left++;
        if (left == 0) this.resumeEditing();
    };

    this.errorSpans = function (word) {
        var found = [], spans = this.overlay.getElementsByTagName('span');
        for (var i = 0; i < spans.length; i++)
            if (spans[i].className == 'rs_err_hl' && spans[i].textContent == word) found.push(spans[i]);
        return found;
    };

    this.ignoreAll = function (word) {
        this.ignoreAllWords.push(word);
        var spans = this.errorSpans(word);
        for (var i = 0; i < spans.length; i++) spans[i].parentNode.replaceChild(document.createTextNode(word), spans[i]);
        this.afterChange();
    };

    this.changeAll = function (word, text) {
        var spans = this.errorSpans(word);
        for (var i = 0; i < spans.length; i++) spans[i].parentNode.replaceChild(document.createTextNode(text), spans[i]);
        this.afterChange();
    };

    this.addWord = function (word) {
        var f = { action: 'add', w: word, UserDictionaryFile: this.configValue('UserDictionaryFile') };
        if (this.useXMLHTTP && window.XMLHttpRequest) {
            rsw_post(this.rapidSpellWebPage, f, function (text) {
                var e = /<div id='errorContent'>([\s\S]*?)<\/div>/.exec(text);
                if (e) alert(e[1]);
            });
        } else {
            rsw_postForm(this.rapidSpellWebPage, f);
        }
        this.ignoreAll(word);
    };
}

// Answer of the form (iframe) transport.
function _rsCallBack(html, errors) {
    if (rsw_activeChecker != null) rsw_activeChecker.onResult(html, errors);
}

// ---- transports ----

function rsw_xmlEscape(s) {
    return String(s).replace(/&/g, '&amp;').replace(/</g, '&lt;').replace(/>/g, '&gt;');
}

function rsw_post(url, fields, onAnswer) {
    var body = '<r>';
    for (var k in fields) body += '<' + k + '>' + rsw_xmlEscape(fields[k] == null ? '' : fields[k]) + '</' + k + '>';
    body += '</r>';
    var req = new XMLHttpRequest();
    req.open('POST', url, true);
    req.setRequestHeader('Content-Type', 'text/xml; charset=utf-8');
    req.onreadystatechange = function () { if (req.readyState == 4) onAnswer(req.responseText); };
    req.send(body);
}

function rsw_postForm(url, fields) {
    var f = document.createElement('form');
    f.method = 'post';
    f.action = url;
    f.target = 'rswinline';
    f.acceptCharset = 'UTF-8';
    f.style.display = 'none';
    for (var k in fields) {
        var i = document.createElement('input');
        i.type = 'hidden';
        i.name = k;
        i.value = fields[k] == null ? '' : fields[k];
        f.appendChild(i);
    }
    document.body.appendChild(f);
    f.submit();
    document.body.removeChild(f);
}

// ---- the suggestions menu ----

function rsw_hideCM() {
    if (rsw_menu != null) { rsw_menu.parentNode.removeChild(rsw_menu); rsw_menu = null; }
}

function rsw_menuItem(menu, text, className, action) {
    var d = document.createElement('div');
    d.className = className;
    d.appendChild(document.createTextNode(text));
    if (action) d.onmousedown = function (ev) { if (ev && ev.stopPropagation) ev.stopPropagation(); action(ev); return false; };
    menu.appendChild(d);
    return d;
}

function rsw_showMenu(suggestions, element, event) {
    rsw_hideCM();
    var o = element.parentNode;
    while (o != null && !o.rsw_checker) o = o.parentNode;
    if (o == null) return;
    var sc = o.rsw_checker;
    var word = element.textContent;
    var menu = document.createElement('div');
    menu.className = 'rs_menu';
    if (suggestions.length == 0) rsw_menuItem(menu, sc.noSuggestionsText, 'rs_menu_disabled', null);
    for (var i = 0; i < suggestions.length; i++) {
        var s = suggestions[i].replace(/\^apos\^/g, "'");
        if (s.charAt(0) == '#') {
            rsw_menuItem(menu, sc.removeDuplicateText, 'rs_menu_item rs_menu_sugg', function () { sc.replaceError(element, ''); });
            continue;
        }
        var item = rsw_menuItem(menu, s, 'rs_menu_item rs_menu_sugg', (function (t) { return function () { sc.replaceError(element, t); }; })(s));
        if (sc.showChangeAllItem) {
            var all = document.createElement('span');
            all.className = 'rs_menu_all';
            all.appendChild(document.createTextNode(sc.changeAllText));
            all.onmousedown = (function (t) { return function (ev) { if (ev && ev.stopPropagation) ev.stopPropagation(); sc.changeAll(word, t); return false; }; })(s);
            item.appendChild(all);
        }
    }
    rsw_menuItem(menu, '', 'rs_menu_sep', null);
    rsw_menuItem(menu, sc.ignoreAllText, 'rs_menu_item', function () { sc.ignoreAll(word); });
    if (sc.showAddMenuItem) rsw_menuItem(menu, sc.addText, 'rs_menu_item', function () { sc.addWord(word); });
    rsw_menuItem(menu, sc.editText, 'rs_menu_item', function () {
        var t = prompt(sc.editText, word);
        if (t != null) sc.replaceError(element, t); else rsw_hideCM();
    });
    var ev = event || window.event;
    var x = ev.pageX != null ? ev.pageX : ev.clientX + document.documentElement.scrollLeft;
    var y = ev.pageY != null ? ev.pageY : ev.clientY + document.documentElement.scrollTop;
    menu.style.left = x + 'px';
    menu.style.top = (y + 4) + 'px';
    document.body.appendChild(menu);
    rsw_menu = menu;
}

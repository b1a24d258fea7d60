// pinToolbar client: the objToolbars object the page's toolbarCreate<ClientID>(objToolbars, name)
// fills (createToolbar, create<Item>, add, create), and the items' events. An item's action is
// either "tbEvent_<ClientID>", called in the parent page as action(tag, keyCode), or the user's
// script (a parent function name, else code run in the parent page).
function pinToolbarItem(typeIntern, props) {
    this.typeIntern = typeIntern;
    this.enabled = true;
    for (var k in props) this[k] = props[k];
}

function pinToolbarBar() {
    this.action = ''; this.design = 3; this.height = ''; this.border = false; this.items = [];
}
pinToolbarBar.prototype.add = function (item) { this.items.push(item); };

function pinToolbarList(typeIntern, props) {
    pinToolbarItem.call(this, typeIntern, props);
    this.items = []; this.selectedIndex = -1;
}
pinToolbarList.prototype.add = function (item) { this.items.push(item); };

function pinToolbars() { this.backcolor = ''; this.toolbars = []; }
pinToolbars.prototype = {
    createToolbar: function () { return new pinToolbarBar(); },
    createButton: function (text, img, action, tip, tag) {
        return new pinToolbarItem('BUTTON', { text: text, img: img, action: action, tip: tip, tag: tag });
    },
    createCheckButton: function (text, img, action, tip, tag, selected, group) {
        return new pinToolbarItem('CHECKBUTTON', { text: text, img: img, action: action, tip: tip, tag: tag, selected: !!selected, group: group || '' });
    },
    createColorButton: function (img, img2, action, tip, tip2, tag, color) {
        return new pinToolbarItem('COLORBUTTON', { img: img, img2: img2, action: action, tip: tip, tip2: tip2, tag: tag, color: color || '#000000' });
    },
    createMenuButton: function (text, img, img2, action, tip, tip2, tag) {
        return new pinToolbarList('MENUBUTTON', { text: text, img: img, img2: img2, action: action, tip: tip, tip2: tip2, tag: tag, update: true, popupwidth: '' });
    },
    createMenuItem: function (text, img, tip, value, tag, id) {
        return new pinToolbarItem('ITEM', { text: text, img: img, tip: tip, value: value, tag1: tag, id: id });
    },
    createPopupButton: function (text, img, action, tip, tag, url) {
        return new pinToolbarItem('POPUPBUTTON', { text: text, img: img, action: action, tip: tip, tag: tag, url: url, value: '', popupwidth: '300', popupheight: '200' });
    },
    createLabel: function (text) { return new pinToolbarItem('LABEL', { text: text, tag: '' }); },
    createInput: function (width, text, action, tag) {
        return new pinToolbarItem('INPUT', { width: width, text: text, action: action, tag: tag, maxlength: 100, password: false });
    },
    createStyleCombo: function (action, tip, tag) {
        return new pinToolbarList('STYLECOMBO', { action: action, tip: tip, tag: tag, width: '', popupwidth: '', popupheight: '', displayValue: 'text' });
    },
    createStyleComboItem: function (text, img, tip, value, tag, id) {
        return new pinToolbarItem('ITEM', { text: text, img: img, tip: tip, value: value, tag1: tag, id: id });
    },
    createDistance: function (width, useBg) { return new pinToolbarItem('DISTANCE', { width: width, useBg: useBg, tag: '' }); },
    createSeparator: function (img) { return new pinToolbarItem('SEPARATOR', { img: img, tag: '' }); },
    add: function (toolbar) { this.toolbars.push(toolbar); },

    getElementById: function (id) {
        for (var t = 0; t < this.toolbars.length; t++)
            for (var i = 0; i < this.toolbars[t].items.length; i++)
                if (this.toolbars[t].items[i].tag == id) return this.toolbars[t].items[i];
        return null;
    },

    // "tag:value;" for each item the server knows (posting back through tbEvent_): check buttons
    // 1/0, colours, popup values, input texts, the selected item id of lists.
    __getStatus: function () {
        var s = '';
        for (var t = 0; t < this.toolbars.length; t++) {
            var bar = this.toolbars[t];
            for (var i = 0; i < bar.items.length; i++) {
                var it = bar.items[i], v = null;
                if (!it.tag || String(it.action || bar.action).indexOf('tbEvent_') != 0) continue;
                switch (it.typeIntern) {
                    case 'CHECKBUTTON': v = it.selected ? '1' : '0'; break;
                    case 'COLORBUTTON': v = it.color; break;
                    case 'POPUPBUTTON': v = it.value; break;
                    case 'INPUT': v = it.text; break;
                    case 'MENUBUTTON': case 'STYLECOMBO':
                        v = it.selectedIndex >= 0 && it.items[it.selectedIndex] ? it.items[it.selectedIndex].id : ''; break;
                }
                if (v !== null) s += it.tag + ':' + v + ';';
            }
        }
        return s;
    },

    fire: function (bar, item, keyCode) {
        var action = item.action || bar.action;
        if (!action || !item.enabled) return;
        var p = window.parent;
        if (typeof p[action] == 'function') p[action](item.tag, keyCode);
        else p.eval(action);
    },

    create: function () {
        var self = this, doc = document;
        if (this.backcolor) doc.body.style.background = this.backcolor;
        function el(tag, cls) { var e = doc.createElement(tag); if (cls) e.className = cls; return e; }
        function face(e, text, img) {
            if (img) { var i = el('img'); i.src = img; i.alt = ''; e.appendChild(i); }
            if (text) e.appendChild(doc.createTextNode((img ? ' ' : '') + text));
        }
        function list(it, bar) {
            var sel = el('select');
            sel.title = it.tip || '';
            if (it.width) sel.style.width = /^\d+$/.test(it.width) ? it.width + 'px' : it.width;
            if (it.typeIntern == 'MENUBUTTON' && it.text) {
                var head = el('option'); head.text = it.text; head.value = ''; sel.appendChild(head);
            }
            for (var k = 0; k < it.items.length; k++) {
                var o = el('option'); o.text = it.items[k].text; o.value = it.items[k].id;
                o.disabled = it.items[k].enabled === false; sel.appendChild(o);
            }
            var offset = sel.options.length - it.items.length;
            if (it.selectedIndex >= 0) sel.selectedIndex = Number(it.selectedIndex) + offset;
            sel.onchange = function () { it.selectedIndex = sel.selectedIndex - offset; self.fire(bar, it, 0); };
            return sel;
        }
        for (var t = 0; t < this.toolbars.length; t++) {
            var bar = this.toolbars[t], row = el('div', 'tb style' + bar.design + (bar.border ? ' border' : ''));
            if (bar.height) row.style.height = bar.height + 'px';
            for (var i = 0; i < bar.items.length; i++) {
                (function (it, bar) {
                    var e;
                    switch (it.typeIntern) {
                        case 'BUTTON': case 'CHECKBUTTON': case 'POPUPBUTTON':
                            e = el('button', it.selected ? 'on' : ''); e.type = 'button'; e.title = it.tip || '';
                            face(e, it.text, it.img);
                            e.onclick = function () {
                                if (it.typeIntern == 'CHECKBUTTON') {
                                    if (it.group) {
                                        for (var k = 0; k < bar.items.length; k++)
                                            if (bar.items[k] !== it && bar.items[k].group == it.group) { bar.items[k].selected = false; bar.items[k].el.className = ''; }
                                        it.selected = true;
                                    } else it.selected = !it.selected;
                                    e.className = it.selected ? 'on' : '';
                                }
                                if (it.typeIntern == 'POPUPBUTTON' && it.url) {
                                    // The popup hands its value back through pinToolbarReturn(tag, value).
                                    window.open(it.url, '_blank', 'width=' + it.popupwidth + ',height=' + it.popupheight);
                                    return;
                                }
                                self.fire(bar, it, 0);
                            };
                            break;
                        case 'COLORBUTTON':
                            e = el('input'); e.type = 'color'; e.value = it.color; e.title = it.tip || '';
                            e.onchange = function () { it.color = e.value; self.fire(bar, it, 0); };
                            break;
                        case 'MENUBUTTON': case 'STYLECOMBO':
                            e = list(it, bar);
                            break;
                        case 'INPUT':
                            e = el('input'); e.type = it.password ? 'password' : 'text'; e.value = it.text;
                            e.maxLength = it.maxlength;
                            if (it.width) e.style.width = /^\d+$/.test(it.width) ? it.width + 'px' : it.width;
                            e.onkeyup = function (ev) { it.text = e.value; self.fire(bar, it, ev.keyCode); };
                            break;
                        case 'LABEL':
                            e = el('span'); e.appendChild(doc.createTextNode(it.text));
                            break;
                        case 'DISTANCE':
                            e = el('span', 'dist' + (it.useBg ? ' bg' : '')); e.style.display = 'inline-block';
                            e.style.width = (it.width || 0) + 'px';
                            break;
                        case 'SEPARATOR':
                            if (it.img) { e = el('img'); e.src = it.img; e.alt = '|'; } else e = el('span', 'sep');
                            break;
                    }
                    if (!e) return;
                    if (it.enabled === false) e.disabled = true;
                    it.el = e;
                    row.appendChild(e);
                })(bar.items[i], bar);
            }
            doc.body.appendChild(row);
        }
    }
};

// Called by a popup page opened from a popup button: stores its value and runs the action.
function pinToolbarReturn(tag, value) {
    var o = window.__pinToolbars;
    for (var t = 0; t < o.toolbars.length; t++)
        for (var i = 0; i < o.toolbars[t].items.length; i++)
            if (o.toolbars[t].items[i].tag == tag) { o.toolbars[t].items[i].value = value; o.fire(o.toolbars[t], o.toolbars[t].items[i], 0); return; }
}

function pinToolbarLoad() {
    var name = window.name;
    window.__pinToolbars = new pinToolbars();
    window.parent['toolbarCreate' + name](window.__pinToolbars, name);
}

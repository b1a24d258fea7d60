// Client side of DayPilotMenu. The server renders the menu as a hidden div holding one <a> per
// item and creates the object with new DayPilotMenu.Menu('<ClientID>'), then sets its border and
// zIndex. Uses Common.js.
//
// The opener shows the menu with menu.show(source): source is stored on the div as "event",
// where JavaScript items read it (as e). PostBack and CallBack items call
// DayPilotMenu.click(a, command, action), which hides the menu and hands source, command and
// action to source.onMenuClick(source, command, action) when the opener has set that handler.
var DayPilotMenu = {
    menus: [],

    Menu: function (id) {
        this.id = id;
        this.border = null;
        this.zIndex = 10;
        var div = document.getElementById(id);
        if (div) {
            div.menu = this;
            var menu = this;
            // Any item click closes the menu, after the item's own handler has run.
            DayPilotCommon.attach(div, 'click', function () { menu.hide(); });
        }
        DayPilotMenu.menus.push(this);
        if (!DayPilotMenu.attached) {
            DayPilotMenu.attached = true;
            DayPilotCommon.attach(document, 'mousedown', DayPilotMenu.mousedown);
        }
    },

    // Hides every open menu.
    hideAll: function () {
        for (var i = 0; i < DayPilotMenu.menus.length; i++) {
            DayPilotMenu.menus[i].hide();
        }
    },

    // A mousedown outside an open menu closes it.
    mousedown: function (e) {
        e = e || window.event;
        var target = e.target || e.srcElement;
        for (var i = 0; i < DayPilotMenu.menus.length; i++) {
            var div = document.getElementById(DayPilotMenu.menus[i].id);
            if (div && !DayPilotCommon.contains(div, target)) {
                DayPilotMenu.menus[i].hide();
            }
        }
    },

    // Called by PostBack and CallBack items.
    click: function (a, command, action) {
        var div = a.parentNode;
        var source = div.event || div.selection || div.resource;
        if (div.menu) {
            div.menu.hide();
        } else {
            div.style.display = 'none';
        }
        if (source && typeof source.onMenuClick == 'function') {
            source.onMenuClick(source, command, action);
        }
    }
};

DayPilotMenu.Menu.prototype.show = function (e) {
    DayPilotMenu.hideAll();
    var div = document.getElementById(this.id);
    if (!div) {
        return;
    }
    div.event = e;
    div.selection = null;
    div.resource = null;
    // Positioned in page coordinates, so it is moved out of any positioned container.
    if (div.parentNode != document.body) {
        document.body.appendChild(div);
    }
    var pos = DayPilotCommon.mouse;
    div.style.position = 'absolute';
    div.style.left = pos.x + 'px';
    div.style.top = pos.y + 'px';
    if (this.border) {
        div.style.border = this.border;
    }
    div.style.zIndex = this.zIndex;
    div.style.display = 'block';
};

DayPilotMenu.Menu.prototype.hide = function () {
    var div = document.getElementById(this.id);
    if (div) {
        div.style.display = 'none';
    }
};

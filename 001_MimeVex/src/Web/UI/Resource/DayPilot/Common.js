// Functions shared by the DayPilot client scripts (Menu.js uses them). The page always
// includes this file.
var DayPilotCommon = {
    // The last mouse position, in page coordinates.
    mouse: { x: 0, y: 0 },

    // Attaches a handler to an element's event.
    attach: function (element, name, handler) {
        if (element.addEventListener) {
            element.addEventListener(name, handler, false);
        } else if (element.attachEvent) {
            element.attachEvent('on' + name, handler);
        }
    },

    // The page position of a mouse event.
    position: function (e) {
        e = e || window.event;
        if (typeof e.pageX == 'number') {
            return { x: e.pageX, y: e.pageY };
        }
        var d = document.documentElement, b = document.body;
        return {
            x: e.clientX + (d.scrollLeft || b.scrollLeft || 0),
            y: e.clientY + (d.scrollTop || b.scrollTop || 0)
        };
    },

    // Whether node lies inside container (or is it).
    contains: function (container, node) {
        while (node) {
            if (node == container) {
                return true;
            }
            node = node.parentNode;
        }
        return false;
    }
};

(function () {
    function track(e) {
        DayPilotCommon.mouse = DayPilotCommon.position(e);
    }
    DayPilotCommon.attach(document, 'mousemove', track);
    DayPilotCommon.attach(document, 'mousedown', track);
    DayPilotCommon.attach(document, 'contextmenu', track);
})();

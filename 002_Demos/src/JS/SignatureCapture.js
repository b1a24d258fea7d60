// Signature capture for the SignName control (Edit mode): drawing on div#Canvas with the mouse
// (or a pen or finger) leaves .point divs and appends "x~y~w~h:" per point to the hidden text box.
var SignatureCapture = { canvas: null, box: null, drawing: false, last: null };

function load(hiddenId) {
	var sc = SignatureCapture;
	sc.canvas = document.getElementById('Canvas');
	sc.box = document.getElementById(hiddenId);
	sc.canvas.style.position = 'relative';
	sc.canvas.style.touchAction = 'none';
	// Strokes kept from before a postback are drawn again.
	var old = sc.box.value.split(':');
	for (var i = 0; i < old.length; i++) {
		var p = old[i].split('~');
		if (p.length == 4) SignatureCapture_Point(parseInt(p[0], 10), parseInt(p[1], 10), false);
	}
	sc.canvas.onpointerdown = function (e) { sc.drawing = true; sc.last = null; SignatureCapture_Move(e); };
	sc.canvas.onpointermove = SignatureCapture_Move;
	document.addEventListener('pointerup', function () { sc.drawing = false; sc.last = null; });
}

function SignatureCapture_Move(e) {
	var sc = SignatureCapture;
	if (!sc.drawing) return;
	var r = sc.canvas.getBoundingClientRect();
	var x = Math.round(e.clientX - r.left), y = Math.round(e.clientY - r.top);
	if (x < 0 || y < 0 || x >= sc.canvas.clientWidth || y >= sc.canvas.clientHeight) return;
	// Points between two moves are filled in, so a fast stroke stays a line.
	var from = sc.last || { x: x, y: y };
	var steps = Math.max(Math.abs(x - from.x), Math.abs(y - from.y), 1);
	for (var i = 1; i <= steps; i++)
		SignatureCapture_Point(Math.round(from.x + (x - from.x) * i / steps), Math.round(from.y + (y - from.y) * i / steps), true);
	sc.last = { x: x, y: y };
	if (e.preventDefault) e.preventDefault();
}

function SignatureCapture_Point(x, y, record) {
	var sc = SignatureCapture, d = document.createElement('div');
	d.className = 'point';
	d.style.left = x + 'px';
	d.style.top = y + 'px';
	sc.canvas.appendChild(d);
	if (record) sc.box.value += x + '~' + y + '~' + d.offsetWidth + '~' + d.offsetHeight + ':';
}

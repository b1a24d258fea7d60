// Crop selection of the image editor's preview frame (mode=editpreview). The editor page holds
// the checkbox DoCrop, the div cropsize and the form fields ImgC1..ImgC8; ImgC5/ImgC6 are the
// width and height, ImgC7/ImgC8 the left and top, ImgC3/ImgC4 the right and bottom edge.
var cropMode = false;
var cropStart = null;

function cropField(name) { return parent.document.forms[0].elements[name]; }

function imagePoint(img, e) {
	var r = img.getBoundingClientRect();
	var x = Math.round(e.clientX - r.left), y = Math.round(e.clientY - r.top);
	return { x: Math.max(0, Math.min(img.width, x)), y: Math.max(0, Math.min(img.height, y)) };
}

function setCrop() {
	cropMode = !cropMode;
	cropStart = null;
	parent.document.getElementById('cropsize').style.display = cropMode ? 'block' : 'none';
	document.getElementById('croppreview').style.visibility = 'hidden';
	if (!cropMode) { parent.document.forms[0].elements['CropImg'].disabled = true; }
	else if (cropField('ImgC5').value != '') { updateCrop(); }
}

function setSelection(a, b) {
	cropField('ImgC7').value = Math.min(a.x, b.x);
	cropField('ImgC8').value = Math.min(a.y, b.y);
	cropField('ImgC5').value = Math.abs(b.x - a.x);
	cropField('ImgC6').value = Math.abs(b.y - a.y);
	updateCrop();
}

function setCoordinates(img, e) {
	if (!cropMode) { return; }
	var p = imagePoint(img, e);
	if (e.preventDefault) { e.preventDefault(); }
	if (cropStart == null) {
		// first click (or the start of a drag): left/top
		cropStart = p;
		cropField('ImgC1').value = p.x;
		cropField('ImgC2').value = p.y;
		img.onmouseup = function (ev) {
			var q = imagePoint(img, ev);
			if (q.x != cropStart.x && q.y != cropStart.y) { setSelection(cropStart, q); cropStart = null; }
		};
	} else {
		// second click: right/bottom
		setSelection(cropStart, p);
		cropStart = null;
	}
}

function updateCrop() {
	var l = parseInt(cropField('ImgC7').value, 10), t = parseInt(cropField('ImgC8').value, 10);
	var w = parseInt(cropField('ImgC5').value, 10), h = parseInt(cropField('ImgC6').value, 10);
	var ok = !(isNaN(l) || isNaN(t) || isNaN(w) || isNaN(h)) && w > 0 && h > 0;
	var box = document.getElementById('croppreview');
	if (ok) {
		var r = document.getElementById('EditImg').getBoundingClientRect();
		box.style.left = (r.left + window.pageXOffset + l) + 'px';
		box.style.top = (r.top + window.pageYOffset + t) + 'px';
		box.style.width = w + 'px';
		box.style.height = h + 'px';
		box.style.visibility = 'visible';
		cropField('ImgC3').value = l + w;
		cropField('ImgC4').value = t + h;
	} else {
		box.style.visibility = 'hidden';
	}
	parent.document.forms[0].elements['CropImg'].disabled = !(ok && cropMode);
}

// The guide lines follow the pointer.
document.onmousemove = function (e) {
	e = e || window.event;
	var lr = document.getElementById('leftright'), td = document.getElementById('topdown');
	if (lr) { lr.style.top = (e.clientY + window.pageYOffset) + 'px'; }
	if (td) { td.style.left = (e.clientX + window.pageXOffset) + 'px'; }
};

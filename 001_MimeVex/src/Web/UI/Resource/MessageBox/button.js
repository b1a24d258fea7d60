<script type="text/javascript">
// One themed button: its number (MessageBoxButtons), caption, images and class.
function messageBoxButton(id, text, img, imgOver, imgDown, className) {
	this.id = id;
	this.text = text;
	this.img = img;
	this.imgOver = imgOver;
	this.imgDown = imgDown;
	this.className = className;
}
messageBoxButton.prototype.create = function (onclick) {
	var b = this, el;
	if (b.img) {
		el = document.createElement('img');
		el.src = b.img;
		el.alt = b.text || '';
		el.style.cursor = 'pointer';
		if (b.imgOver) { el.onmouseover = function () { el.src = b.imgOver; }; el.onmouseout = function () { el.src = b.img; }; }
		if (b.imgDown) { el.onmousedown = function () { el.src = b.imgDown; }; }
	} else {
		el = document.createElement('input');
		el.type = 'button';
		el.value = b.text || '';
	}
	if (b.className) el.className = b.className;
	el.setAttribute('data-mb-button', b.id);
	el.onclick = function () { onclick(b.id); return false; };
	return el;
};
</script>

<script type="text/javascript">
// A box for one MessageBox control. show() writes "<button>|<input text>" into the hidden field
// named uniqueId when a button is pressed, and posts the form back unless asked not to.
function messageBox(clientId, width, height, centered, theme) {
	this.clientId = clientId;
	this.width = width;
	this.height = height;
	this.centered = centered;
	this.theme = theme;
	this.el = document.createElement('div');
	this.el.id = clientId + '_box';
	this.el.style.display = 'none';
}
messageBox.prototype.done = function (button, text, postback, uniqueId) {
	var f = document.getElementsByName(uniqueId)[0];
	if (f) f.value = button + '|' + (text == null ? '' : text);
	this.el.style.display = 'none';
	this.el.innerHTML = '';
	if (postback != MB_POSTBACK_NONE) __doPostBack(uniqueId, '');
};
messageBox.prototype.show = function (text, elements, caption, style, postback, defaultInput, masked, x, y, iconUrl, targetElID, uniqueId) {
	var me = this, t = this.theme, i, shown = [];
	for (i = 0; i < 4; i++) if (elements & MB_BUTTON_FLAGS[i]) shown.push(t.buttons[i]);
	if (style == MB_STYLE_BROWSER) {
		var msg = caption ? caption + '\r\n\r\n' + text : text;
		if (elements & MB_ELEMENT_INPUT) {
			var r = window.prompt(msg, defaultInput);
			var b = r == null ? shown[shown.length - 1] : shown[0];
			me.done(b ? b.id : 0, r, postback, uniqueId);
		} else if (shown.length > 1) {
			me.done(window.confirm(msg) ? shown[0].id : shown[shown.length - 1].id, '', postback, uniqueId);
		} else {
			window.alert(msg);
			me.done(shown.length ? shown[0].id : 0, '', postback, uniqueId);
		}
		return;
	}
	var box = me.el, input = null;
	box.innerHTML = '';
	box.className = t.bodyCss;
	if (style == MB_STYLE_MODAL) {
		var cover = document.createElement('div');
		cover.style.cssText = 'position:fixed;left:0;top:0;width:100%;height:100%;z-index:9998;background:#000;opacity:0.2';
		box.appendChild(cover);
	}
	var win = document.createElement('div');
	win.style.cssText = 'position:absolute;z-index:9999;background:#fff;border:1px solid #888';
	if (me.width) win.style.width = me.width + 'px';
	if (me.height) win.style.minHeight = me.height + 'px';
	box.appendChild(win);
	var title = document.createElement('div');
	title.className = t.titleCss;
	title.innerHTML = caption;
	win.appendChild(title);
	var press = function (id) { me.done(id, input ? input.value : '', postback, uniqueId); };
	if (elements & MB_ELEMENT_CLOSE) {
		var c = t.close.create(press);
		c.style.cssFloat = 'right';
		title.insertBefore(c, title.firstChild);
	}
	var message = document.createElement('div');
	message.className = t.messageCss;
	if (iconUrl) { var ic = document.createElement('img'); ic.src = iconUrl; message.appendChild(ic); }
	var span = document.createElement('span');
	span.innerHTML = text;
	message.appendChild(span);
	win.appendChild(message);
	if (elements & MB_ELEMENT_INPUT) {
		var area = document.createElement('div');
		area.className = t.inputBoxAreaCss;
		input = document.createElement('input');
		input.type = masked ? 'password' : 'text';
		input.className = t.inputBoxCss;
		input.value = defaultInput;
		area.appendChild(input);
		win.appendChild(area);
	}
	var buttons = document.createElement('div');
	buttons.className = t.buttonsAreaCss;
	for (i = 0; i < shown.length; i++) buttons.appendChild(shown[i].create(press));
	win.appendChild(buttons);
	box.style.display = '';
	if (me.centered) {
		x = mbBrowser.scrollX() + Math.max(0, (mbBrowser.width() - win.offsetWidth) / 2);
		y = mbBrowser.scrollY() + Math.max(0, (mbBrowser.height() - win.offsetHeight) / 2);
	}
	win.style.left = x + 'px';
	win.style.top = y + 'px';
	if (input) input.focus();
};
</script>

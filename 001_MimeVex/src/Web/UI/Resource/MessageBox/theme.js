<script type="text/javascript">
// The classes of the box's parts and its five buttons, as MBThemes.xml names them.
function messageBoxTheme(bodyCss, titleCss, messageCss, inputBoxCss, inputBoxAreaCss, buttonsAreaCss, b1, b2, b3, b4, close) {
	this.bodyCss = bodyCss;
	this.titleCss = titleCss;
	this.messageCss = messageCss;
	this.inputBoxCss = inputBoxCss;
	this.inputBoxAreaCss = inputBoxAreaCss;
	this.buttonsAreaCss = buttonsAreaCss;
	this.buttons = [b1, b2, b3, b4];
	this.close = close;
}
</script>

<script type="text/javascript">
// Browser facts the message box needs: the page's scroll offset and viewport size.
var mbBrowser = {
	scrollX: function () { return window.pageXOffset || document.documentElement.scrollLeft || document.body.scrollLeft || 0; },
	scrollY: function () { return window.pageYOffset || document.documentElement.scrollTop || document.body.scrollTop || 0; },
	width: function () { return window.innerWidth || document.documentElement.clientWidth || document.body.clientWidth; },
	height: function () { return window.innerHeight || document.documentElement.clientHeight || document.body.clientHeight; }
};
</script>

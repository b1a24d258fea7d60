<script type="text/javascript">
// Display elements and styles as the server's enums number them.
var MB_BUTTON_FLAGS = [1, 2, 4, 8];
var MB_ELEMENT_CLOSE = 16;
var MB_ELEMENT_INPUT = 32;
var MB_STYLE_BROWSER = 0;
var MB_STYLE_MODAL = 1;
var MB_POSTBACK_NONE = 0;
</script>

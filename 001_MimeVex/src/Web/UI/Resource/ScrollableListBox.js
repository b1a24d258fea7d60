<script type="text/javascript">
// The select sits in <div id="<id>_div">: showing every option and widening the select to at
// least the div leaves the scrolling to the div.
function __ScrollableListBoxRefineHeightAndWidth(id) {
	var lb = document.getElementById(id);
	var div = document.getElementById(id + '_div');
	if (lb == null || div == null) return;
	lb.size = Math.max(lb.options.length, 2);
	if (lb.offsetWidth < div.clientWidth) lb.style.width = div.clientWidth + 'px';
}
</script>

// The album's player in the iframe page: it reads uiconfig, config and the slide data from the
// page (base = the iframe's [ThisPagePath]), loads the photos with a progress bar, then shows
// them one at a time with thumbnails, previous/next and a timed play.
var SlideShow = {
	base: '', slides: [], index: 0, playing: false, loop: false, speed: 5, timer: null,
	$: function (id) { return document.getElementById(id); },
	get: function (key, done) {
		var x = new XMLHttpRequest();
		x.open('GET', this.base + key + '=true', true);
		x.onreadystatechange = function () { if (x.readyState == 4) done(x.responseXML); };
		x.send(null);
	},
	start: function (base) {
		var me = this;
		me.base = base;
		me.$('spaProgress').style.backgroundImage = 'url(' + base + 'prgemp=true)';
		me.$('spaBar').style.backgroundImage = 'url(' + base + 'prggrn=true)';
		me.$('spaPlay').src = base + 'Mega=true';
		me.get('uiconfig', function (ui) {
			me.ui = ui.getElementsByTagName('labels')[0];
			me.get('config', function (config) {
				me.thumbHeight = config.getElementsByTagName('thumbs')[0].getAttribute('height');
				me.get('data', function (data) { me.read(data); });
			});
		});
	},
	read: function (data) {
		var me = this, i, player = data.getElementsByTagName('player')[0];
		var speed = player.getElementsByTagName('speed')[0];
		me.loop = player.getAttribute('loop') == 'True';
		me.index = parseInt(player.getAttribute('startIndex'), 10) || 0;
		me.speed = parseInt(speed.getAttribute('default'), 10);
		var nodes = data.getElementsByTagName('slide');
		for (i = 0; i < nodes.length; i++) {
			var images = nodes[i].getElementsByTagName('image');
			var title = nodes[i].getElementsByTagName('title')[0], details = nodes[i].getElementsByTagName('details')[0];
			me.slides.push({ thumb: images[0].textContent, big: images[1].textContent,
				title: title ? title.textContent : '', details: details ? details.textContent : '' });
		}
		var sel = me.$('spaSpeed');
		for (i = parseInt(speed.getAttribute('min'), 10); i <= parseInt(speed.getAttribute('max'), 10); i++) {
			var o = new Option(i, i);
			if (i == me.speed) o.selected = true;
			sel.options[sel.options.length] = o;
		}
		sel.onchange = function () { me.speed = parseInt(sel.value, 10); };
		me.$('spaSpeedLabel').innerHTML = '';
		me.$('spaSpeedLabel').appendChild(document.createTextNode(me.ui.getAttribute('speed')));
		me.$('spaPrev').value = me.ui.getAttribute('prev');
		me.$('spaNext').value = me.ui.getAttribute('next');
		me.$('spaPrev').onclick = function () { me.show(me.index - 1); };
		me.$('spaNext').onclick = function () { me.show(me.index + 1); };
		me.$('spaPlay').onclick = function () { me.play(!me.playing); return false; };
		me.preload(function () {
			me.$('spaSplash').style.display = 'none';
			me.$('spaPlayer').style.display = '';
			me.show(me.index);
			me.play(player.getAttribute('play') == 'True');
		});
	},
	preload: function (done) {
		var me = this, left = me.slides.length, thumbs = me.$('spaThumbs');
		if (left == 0) { done(); return; }
		var one = function () {
			left--;
			me.$('spaBar').style.width = Math.round(100 * (me.slides.length - left) / me.slides.length) + '%';
			if (left == 0) done();
		};
		for (var i = 0; i < me.slides.length; i++) {
			var t = document.createElement('img');
			t.height = me.thumbHeight;
			t.onload = t.onerror = one;
			t.onclick = (function (n) { return function () { me.show(n); }; })(i);
			t.src = me.slides[i].thumb;
			thumbs.appendChild(t);
		}
	},
	show: function (n) {
		var me = this, count = me.slides.length;
		if (count == 0) return;
		if (n < 0) n = me.loop ? count - 1 : 0;
		if (n >= count) { if (!me.loop) { me.play(false); n = count - 1; } else n = 0; }
		me.index = n;
		var s = me.slides[n], thumbs = me.$('spaThumbs').getElementsByTagName('img');
		me.$('spaBig').src = s.big;
		me.$('spaTitle').innerHTML = '';
		me.$('spaTitle').appendChild(document.createTextNode(s.title));
		me.$('spaDetails').innerHTML = '';
		me.$('spaDetails').appendChild(document.createTextNode(s.details));
		me.$('spaCounter').innerHTML = (n + 1) + ' ' + me.ui.getAttribute('of') + ' ' + count;
		for (var i = 0; i < thumbs.length; i++) thumbs[i].className = i == n ? 'spaCurrent' : '';
	},
	play: function (on) {
		var me = this;
		me.playing = on;
		clearTimeout(me.timer);
		me.$('spaPlay').title = me.ui.getAttribute(on ? 'pause' : 'play');
		if (on) me.timer = setTimeout(function () { me.show(me.index + 1); if (me.playing) me.play(true); }, me.speed * 1000);
	}
};

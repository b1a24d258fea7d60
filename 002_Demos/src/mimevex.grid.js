// MimeVex XGrid client. initZALVALINGrids turns each <ntb:grid> XML island the server renders
// into an HTML table: paging and sorting ask the page again with a GET callback (RequestType=GET,
// GridId, StartRecordIndex, PageSize, SortColumn, SortDirection, TableId), which answers with the
// grid XML; Save posts the edited rows as grid XML (RequestType=SAVE, GridId), raising SaveData.
var MIMEVEX_GRID_NS = 'http://www.gridvendor.example';

function initZALVALINGrids() {
    var islands = document.getElementsByTagName('ntb:grid');
    var list = [];
    for (var i = 0; i < islands.length; i++) list.push(islands[i]);
    for (var j = 0; j < list.length; j++) {
        if (!list[j].mimevexGrid && list[j].getAttribute('autoinitializeclientgrid') != 'false')
            list[j].mimevexGrid = new MimeVexGrid(list[j]);
    }
}

function MimeVexGrid(island) {
    this.island = island;
    this.id = island.getAttribute('id');
    this.getUrl = island.getAttribute('gethandler') || '';
    this.saveUrl = island.getAttribute('savehandler') || this.getUrl;
    this.pageSize = parseInt(island.getAttribute('rowsperpage') || '20', 10);
    this.start = 0;
    this.sortColumn = '';
    this.sortDirection = '';
    this.columns = [];
    var cols = this.byTag(island, 'columns')[0];
    if (cols) {
        for (var c = cols.firstChild; c; c = c.nextSibling) {
            if (c.nodeType == 1 && /column$/i.test(c.nodeName)) {
                this.columns.push({
                    label: c.getAttribute('label') || c.getAttribute('xdatafld') || '',
                    field: c.getAttribute('xdatafld') || '',
                    editable: c.getAttribute('editable') != 'false',
                    sortable: c.getAttribute('sortenabled') != 'false',
                    width: c.getAttribute('width'),
                    className: c.getAttribute('classname') || ''
                });
            }
        }
    }
    this.element = document.createElement('div');
    this.element.className = 'mimevex-grid';
    this.element.id = this.id + '_grid';
    var style = island.getAttribute('style');
    if (style) this.element.setAttribute('style', style);
    island.parentNode.insertBefore(this.element, island);
    island.style.display = 'none';
    this.load(island);
}

MimeVexGrid.prototype = {
    byTag: function (node, name) { return node.getElementsByTagName('ntb:' + name); },

    // Reads the rows and field names of the "_default" data source of an island or a reply.
    load: function (root) {
        var sources = this.byTag(root, 'datasource'), ds = null;
        for (var i = 0; i < sources.length; i++)
            if (sources[i].getAttribute('id') == '_default') ds = sources[i];
        this.fields = [];
        this.rows = [];
        if (ds) {
            var structure = this.byTag(ds, 'datasourcestructure')[0];
            if (structure && structure.getAttribute('fieldnames'))
                this.fields = structure.getAttribute('fieldnames').split('|');
            var es = this.byTag(ds, 'e');
            for (var r = 0; r < es.length; r++) {
                var row = { cells: {}, xac: es[r].getAttribute('xac') || '' };
                for (var a = 0; a < es[r].attributes.length; a++) {
                    var at = es[r].attributes[a];
                    row.cells[at.name] = at.value;
                }
                this.rows.push(row);
            }
        }
        this.render();
    },

    // Attribute name of a field: its position in base-26 letters (a..z, ba..zz).
    letter: function (field) {
        var i = this.fields.indexOf(field), abc = 'abcdefghijklmnopqrstuvwxyz';
        if (i < 0) return null;
        return (i > 25 ? abc.charAt(Math.floor(i / 26)) : '') + abc.charAt(i % 26);
    },

    render: function () {
        var self = this, doc = document;
        this.element.innerHTML = '';
        var table = doc.createElement('table'), head = table.createTHead(), hr = head.insertRow(-1);
        table.className = 'mimevex-grid-table';
        this.columns.forEach(function (col) {
            var th = doc.createElement('th');
            th.appendChild(doc.createTextNode(col.label));
            if (col.width) th.style.width = col.width + 'px';
            if (col.field == self.sortColumn) th.className = 'sorted-' + self.sortDirection.toLowerCase();
            if (col.sortable) th.onclick = function () { self.sort(col.field); };
            hr.appendChild(th);
        });
        var body = doc.createElement('tbody');
        table.appendChild(body);
        this.rows.forEach(function (row) {
            var tr = body.insertRow(-1);
            if (row.xac) tr.className = 'dirty';
            self.columns.forEach(function (col) {
                var td = tr.insertCell(-1), key = self.letter(col.field);
                if (col.className) td.className = col.className;
                td.appendChild(doc.createTextNode(key && row.cells[key] != null ? row.cells[key] : ''));
                if (col.editable && key) td.onclick = function () { self.edit(td, row, key, tr); };
            });
        });
        this.element.appendChild(table);
        var bar = doc.createElement('div');
        bar.className = 'mimevex-grid-pager';
        function button(text, cls, enabled, fn) {
            var b = doc.createElement('button');
            b.type = 'button'; b.className = cls; b.disabled = !enabled;
            b.appendChild(doc.createTextNode(text)); b.onclick = fn;
            bar.appendChild(b);
        }
        button('<', 'prev', this.start > 0, function () { self.page(self.start - self.pageSize); });
        var label = doc.createElement('span');
        label.className = 'page';
        label.appendChild(doc.createTextNode(' ' + (Math.floor(this.start / this.pageSize) + 1) + ' '));
        bar.appendChild(label);
        button('>', 'next', this.rows.length >= this.pageSize, function () { self.page(self.start + self.pageSize); });
        button('Save', 'save', true, function () { self.save(); });
        this.element.appendChild(bar);
    },

    edit: function (td, row, key, tr) {
        if (td.firstChild && td.firstChild.nodeName == 'INPUT') return;
        var input = document.createElement('input');
        input.value = row.cells[key] || '';
        td.innerHTML = '';
        td.appendChild(input);
        input.focus();
        function done() {
            if (input.value != (row.cells[key] || '')) {
                row.cells[key] = input.value;
                if (row.xac != 'i') row.xac = 'u';
                tr.className = 'dirty';
            }
            td.innerHTML = '';
            td.appendChild(document.createTextNode(row.cells[key] || ''));
        }
        input.onblur = done;
        input.onkeydown = function (e) { if (e.keyCode == 13) input.blur(); };
    },

    url: function (base, query) { return base + (base.indexOf('?') < 0 ? '?' : '&') + query; },

    request: function (method, url, body, done) {
        var xhr = new XMLHttpRequest(), self = this;
        xhr.open(method, url, true);
        if (body != null) xhr.setRequestHeader('Content-Type', 'text/xml; charset=utf-8');
        xhr.onreadystatechange = function () {
            if (xhr.readyState != 4) return;
            if (xhr.status != 200) { self.element.setAttribute('data-error', String(xhr.status)); return; }
            done(new DOMParser().parseFromString(xhr.responseText, 'text/xml'));
        };
        xhr.send(body);
    },

    page: function (start) {
        var self = this;
        if (start < 0) start = 0;
        var q = 'RequestType=GET&GridId=' + encodeURIComponent(this.id) + '&StartRecordIndex=' + start +
            '&PageSize=' + this.pageSize + '&SortColumn=' + encodeURIComponent(this.sortColumn) +
            '&SortDirection=' + encodeURIComponent(this.sortDirection) + '&TableId=_default';
        this.request('GET', this.url(this.getUrl, q), null, function (xml) { self.start = start; self.load(xml); });
    },

    sort: function (field) {
        this.sortDirection = this.sortColumn == field && this.sortDirection == 'Asc' ? 'Desc' : 'Asc';
        this.sortColumn = field;
        this.page(0);
    },

    save: function () {
        var self = this;
        function esc(s) { return String(s).replace(/&/g, '&amp;').replace(/</g, '&lt;').replace(/"/g, '&quot;'); }
        var xml = '<ntb:grid xmlns:ntb="' + MIMEVEX_GRID_NS + '" id="' + esc(this.id) +
            '"><ntb:datasources><ntb:datasource id="_default"><ntb:data>';
        this.rows.forEach(function (row) {
            xml += '<ntb:e';
            for (var k in row.cells) if (k != 'xac') xml += ' ' + k + '="' + esc(row.cells[k]) + '"';
            if (row.xac) xml += ' xac="' + row.xac + '"';
            xml += '/>';
        });
        xml += '</ntb:data></ntb:datasource></ntb:datasources></ntb:grid>';
        var q = 'RequestType=SAVE&GridId=' + encodeURIComponent(this.id);
        this.request('POST', this.url(this.saveUrl, q), xml, function () { self.page(self.start); });
    }
};

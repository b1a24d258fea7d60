Imports System.Text.RegularExpressions

''' <summary>
''' The controls' client scripts in headless Chromium (Debian chromium) on pages rendered by the
''' in-process host: each script drives the page and leaves its findings in &lt;pre id="out"&gt;.
''' </summary>
Public Class ClientTests
    Implements IClassFixture(Of ControlsSiteFixture)

    ''' <summary>
    ''' ControlsSiteFixture renders the pages, posts back and runs scripts in the browser through
    ''' Browse. Each Browse call returns the text the script leaves in the page.
    ''' </summary>
    Private ReadOnly _site As ControlsSiteFixture

    Public Sub New(ByVal site As ControlsSiteFixture)
        _site = site
    End Sub

    ''' <summary>
    ''' One bubbling, cancelable keypress is sent per character. Synthetic events do not insert
    ''' text, so the field changes only where the control's own handler writes to it.
    ''' </summary>
    Private Const Type As String = "function type(el, s) { for (var i = 0; i < s.length; i++) { el.dispatchEvent(new KeyboardEvent('keypress', { key: s[i], charCode: s.charCodeAt(i), bubbles: true, cancelable: true })); } } "

    <Fact>
    Public Sub MaskFillsLiteralsAndRefusesWrongCharacters()
        ' Focus shows "(". The digits fill the mask around its literals, while the "x" and the
        ' extra 9 leave it unchanged. On an empty field with the caret at 0, "55a" gives "(55", so
        ' the letter is refused.
        Assert.Equal("(|(555) 123-4567|(55", _site.Browse("Masked.aspx", Type & _
            "var tb = document.getElementById('Phone'); tb.focus(); var a = tb.value; type(tb, '5551234567x9'); var b = tb.value; " & _
            "tb.value = ''; tb.setSelectionRange(0, 0); type(tb, '55a'); out.textContent = a + '|' + b + '|' + tb.value;"))
    End Sub

    <Fact>
    Public Sub MessageBoxShowsButtonsAndInputAndPostsTheAnswer()
        ' The dialog's title, message text, buttons and default input of Ann are read first. After
        ' the input is set to Bob and the second button is clicked, the box is hidden, the hidden
        ' MB1 field holds the text expected before the last "|", which includes Bob, and
        ' __doPostBack is called with MB1.
        Assert.Equal("Question|Your name?It's asked once.|OK,Cancel|Ann|none|4|Bob|MB1", _site.Browse("MsgBox.aspx", _
            "var posted = null; window.__doPostBack = function (t) { posted = t; }; var box = document.getElementById('MB1_box'); " & _
            "var names = []; var b = box.querySelectorAll('[data-mb-button]'); for (var i = 0; i < b.length; i++) names.push(b[i].value); " & _
            "var input = box.querySelector('input[type=text]'); var r = [box.querySelector('.mbTitle').textContent, box.querySelector('.mbMessage').textContent, names.join(','), input.value, box.style.display || 'shown']; " & _
            "input.value = 'Bob'; b[1].click(); r[4] = box.style.display; r.push(document.getElementsByName('MB1')[0].value, posted); out.textContent = r.join('|');"))
    End Sub

    <Fact>
    Public Sub ExDataGridTogglesTheGroupsCells()
        ' The group's three cells start hidden. One click on the icon shows them and records the
        ' icon's id in the ExpandedIDs field, after its leading ", " is stripped. A second click
        ' hides them and leaves the list empty.
        Assert.Equal("none,none,none|,,|g_ctl00_grp_ctl_Icon|none,none,none|", _site.Browse("ExGrid.aspx", _
            "function cells() { var c = document.querySelectorAll('#g td[id=grp]'), s = []; for (var i = 0; i < c.length; i++) s.push(c[i].style.display); return s.join(','); } " & _
            "var icon = document.querySelector('#g img'); var r = [cells()]; icon.click(); r.push(cells(), document.getElementsByName('ExDataGrid_ExpandedIDs_g')[0].value.replace(/^, /, '')); " & _
            "icon.click(); r.push(cells(), document.getElementsByName('ExDataGrid_ExpandedIDs_g')[0].value.replace(/^, /, '')); out.textContent = r.join('|');"))
    End Sub

    <Fact>
    Public Sub ExDataGridRestoresExpandedGroupsAfterPostback()
        Dim html As String = _site.Get("ExGrid.aspx")
        Dim f As New Specialized.NameValueCollection
        ' The posted value uses the same leading ", " form that the client script writes.
        f("ExDataGrid_ExpandedIDs_g") = ", g_ctl00_grp_ctl_Icon"
        Dim back As String = _site.PostBack("ExGrid.aspx", html, f)
        ' The third argument makes the browser run the script against the HTML returned by the
        ' postback. There the group must already be open, with its cells shown and the minus icon.
        Assert.Equal(",,|minus.gif", _site.Browse("ExGrid.aspx", _
            "var c = document.querySelectorAll('#g td[id=grp]'), s = []; for (var i = 0; i < c.length; i++) s.push(c[i].style.display); " & _
            "out.textContent = s.join(',') + '|' + document.querySelector('#g img').src.split('/').pop();", back))
    End Sub

    <Fact>
    Public Sub ListBoxShowsAllOptionsInItsScrollingDiv()
        ' The list shows all 3 options at once, and the select is at least as wide as its
        ' scrolling div's client area.
        Assert.Equal("3|true", _site.Browse("ListBox.aspx", _
            "var l = document.getElementById('L1'), d = document.getElementById('L1_div'); out.textContent = l.size + '|' + (l.offsetWidth >= d.clientWidth);"))
    End Sub

    <Fact>
    Public Sub SignatureRecordsPointsOfAStroke()
        ' A press at (5,5) and a move to (7,7) record three points, one pixel apart. The pointerup
        ' on the document ends the stroke, so the move to (20,20) adds nothing, and three .point
        ' elements are drawn.
        Assert.Equal("5~5~1~1:6~6~1~1:7~7~1~1:|3", _site.Browse("Sign.aspx", _
            "var c = document.getElementById('Canvas'), r = c.getBoundingClientRect(); " & _
            "function at(t, x, y) { c.dispatchEvent(new PointerEvent(t, { clientX: r.left + x, clientY: r.top + y, bubbles: true })); } " & _
            "at('pointerdown', 5, 5); at('pointermove', 7, 7); document.dispatchEvent(new PointerEvent('pointerup')); at('pointermove', 20, 20); " & _
            "out.textContent = document.getElementById('txtCoords').value + '|' + c.querySelectorAll('.point').length;"))
    End Sub

    <Fact>
    Public Sub HighlightTurnsTheTextareaIntoHighlightedCode()
        ' The textarea is gone, and a code element with highlight.js's hljs class holds
        ' highlighted spans, the first line being "Module M".
        Assert.Equal("0|language-vbnet hljs|true|Module M", _site.Browse("Highlight.aspx", _
            "var code = document.querySelector('pre code'); out.textContent = document.getElementsByTagName('textarea').length + '|' + code.className + '|' + (code.querySelectorAll('span').length > 0) + '|' + code.textContent.split('\n')[0];"))
    End Sub
End Class

''' <summary>
''' The album's player in the iframe page, served over HTTP on 127.0.0.1 so that it can call back
''' to its page for its config, slide XML and photos.
''' </summary>
Public Class AlbumClientTests
    Implements IClassFixture(Of ControlsSiteFixture)

    Private ReadOnly _site As ControlsSiteFixture

    Public Sub New(ByVal site As ControlsSiteFixture)
        _site = site
    End Sub

    <Fact>
    Public Sub PlayerLoadsTheSlidesAndShowsTheFirst()
        ' The player is served over HTTP on port 18471. The dumped DOM must show the splash
        ' hidden, the first of two photos loaded through the page's own query, and two 60-pixel
        ' thumbnails.
        _site.Serve(18471)
        Dim dom As String = HeadlessChromium.DumpDom("http://127.0.0.1:18471/Album.aspx?A1Iframe=true")
        Assert.Contains("<div id=""spaSplash"" style=""display: none;"">", dom)
        Assert.Contains("<div id=""spaPlayer"" style="""">", dom)
        Assert.Contains("<img id=""spaBig"" alt="""" src=""http://127.0.0.1:18471/Album.aspx?A1Iframe=true&amp;A1data=true&amp;A1ShowPhoto=true&amp;A1PhotoID=1"">", dom)
        Assert.Contains("<span id=""spaCounter"">1 of 2</span>", dom)
        Assert.Contains("<div id=""spaDetails"">Sea &amp; sky</div>", dom)
        Assert.Equal(2, Regex.Matches(dom, "<img height=""60""").Count)
        Assert.Contains("<input type=""button"" id=""spaNext"" value=""Next &gt;"">", dom)
    End Sub
End Class

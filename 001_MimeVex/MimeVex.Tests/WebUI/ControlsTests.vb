Imports System.Collections.Specialized
Imports System.Text.RegularExpressions

''' <summary>
''' The Web/UI controls' jobs on pages of ControlsSite, run in-process through ApplicationHost.
''' </summary>
Public Class ControlsTests
    Implements IClassFixture(Of ControlsSiteFixture)

    ''' <summary>
    ''' xUnit builds one fixture for the whole class, so the site folder, host and mutable Cookie
    ''' are shared by every test here.
    ''' </summary>
    Private ReadOnly _site As ControlsSiteFixture

    Public Sub New(ByVal site As ControlsSiteFixture)
        _site = site
    End Sub

    ''' <summary>
    ''' This takes name/value pairs in order, so an odd count throws on the missing value, and a
    ''' repeated name keeps its last value. For example, Fields("__EVENTTARGET", "Nav1",
    ''' "__EVENTARGUMENT", "PAGE_3") gives two fields.
    ''' </summary>
    Private Shared Function Fields(ParamArray pairs As String()) As NameValueCollection
        Dim f As New NameValueCollection
        For i As Integer = 0 To pairs.Length - 1 Step 2
            f(pairs(i)) = pairs(i + 1)
        Next
        Return f
    End Function

    ''' <summary>
    ''' This captures the Log label's text up to the first "&lt;". When the span is missing, the
    ''' failed match yields "".
    ''' </summary>
    Private Shared Function LogOf(ByVal html As String) As String
        Return Regex.Match(html, "<span id=""Log"">([^<]*)</span>").Groups(1).Value
    End Function

    <Fact>
    Public Sub PagersRaiseCommandWithTargetPageAndTimerRaisesElapsed()
        ' Every PostBack below reuses this first GET's hidden fields, so each postback is
        ' independent of the ones before it.
        Dim html As String = _site.Get("Navigators.aspx")
        ' The pager links are asserted after HTML decoding, while the timer script is matched in
        ' the raw html.
        Dim shown As String = System.Net.WebUtility.HtmlDecode(html)
        Assert.Contains("__doPostBack('Nav1','PAGE_3')"" title=""4"">4</a>", shown)
        Assert.Contains("__doPostBack('Nav2','PAGE_3')"" title=""4"">4</a>", shown)
        Assert.Contains("window.setTimeout( Timer1_OnElapsed , 1500 )", html)
        ' DataGrid posts are checked with Contains: PAGE_3 logs PAGE=3 and LAST logs LAST=3. The
        ' GridView's NEXT must log exactly "GV:NEXT=1;".
        Assert.Contains("DG:PAGE=3;", LogOf(_site.PostBack("Navigators.aspx", html, Fields("__EVENTTARGET", "Nav1", "__EVENTARGUMENT", "PAGE_3"))))
        Assert.Contains("DG:LAST=3;", LogOf(_site.PostBack("Navigators.aspx", html, Fields("__EVENTTARGET", "Nav1", "__EVENTARGUMENT", "LAST"))))
        Assert.Equal("GV:NEXT=1;", LogOf(_site.PostBack("Navigators.aspx", html, Fields("__EVENTTARGET", "Nav2", "__EVENTARGUMENT", "NEXT"))))
        Assert.Equal("Elapsed=1500;", LogOf(_site.PostBack("Navigators.aspx", html, Fields("__EVENTTARGET", "Timer1", "__EVENTARGUMENT", "1500"))))
    End Sub

    <Fact>
    Public Sub ExDataGridKeepsExpandedGroupsAndRestoresThemWithTodaysIds()
        Dim html As String = _site.Get("ExGrid.aspx")
        Assert.Contains("ToggleExpand(&#39;grp&#39;, this, &#39;g&#39;);", html)
        Assert.Contains("<input type=""hidden"" name=""ExDataGrid_ExpandedIDs_g""", html)
        Assert.Contains("style=""display:none;border-style:none""", html)
        ' An empty capture means no group icon was rendered with the expected id shape.
        Dim icon As String = Regex.Match(html, "id=""(g_\w+_grp_ctl_Icon)""").Groups(1).Value
        Assert.NotEqual("", icon)
        ' The hidden field is posted with a leading ", ", and the log must show the icon id alone,
        ' so the empty entry has to be dropped.
        Dim back As String = _site.PostBack("ExGrid.aspx", html, Fields("ExDataGrid_ExpandedIDs_g", ", " & icon))
        Assert.Equal("Expanded=" & icon, LogOf(back))
        ' The startup script takes the group from the icon's id as Mono renders it.
        Assert.Contains("/_ctl\d*_(.+)_ctl_Icon$/", back)
        ' The rendered hidden field must carry the expanded id again, so it survives the next
        ' postback.
        Assert.Contains("value=""" & icon & """", back)
    End Sub

    <Fact>
    Public Sub MaskedTextBoxScriptsTextAndValidators()
        Dim html As String = _site.Get("Masked.aspx")
        Assert.Contains("function MaskedTextBox_NS_VerifyMask(e, id, mask, autofill)", html)
        Assert.Contains("onkeypress=""MaskedTextBox_NS_VerifyMask(event, &#39;Phone&#39;, &#39;(999) 999-9999&#39;, true);""", html)
        Assert.Contains("var MaskedTextBox_NS_Phone_OldVal = '';", html)
        ' The MSIE 6 User-Agent switches the page to the IE script and a mask attribute. The
        ' fixture's default Chrome agent gets the NS functions.
        Dim ie As String = _site.Get("Masked.aspx", "", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)")
        Assert.Contains("function MaskedTextBox_IE_addEvent(id)", ie)
        Assert.Contains("mask=""(999) 999-9999""", ie)
        Dim back As String = _site.PostBack("Masked.aspx", html, Fields("Phone", "(555) 123-4567"))
        Assert.Equal("Valid=True;Changed=(555) 123-4567;Raw=5551234567;", LogOf(back))
        Assert.Contains("var MaskedTextBox_NS_Phone_OldVal = '\u0028555\u0029 123\u002d4567';", back)
        ' An empty post matches exactly "Valid=False;": text that stays empty raises no
        ' TextChanged. The "555" case below uses Contains because a Changed entry follows.
        Assert.Equal("Valid=False;", LogOf(_site.PostBack("Masked.aspx", html, Fields("Phone", ""))))
        Assert.Contains("Valid=False;", LogOf(_site.PostBack("Masked.aspx", html, Fields("Phone", "555"))))
    End Sub

    <Fact>
    Public Sub MaskedTextBoxAppendsItsFocusMaskToTheAuthorsOnFocus()
        Dim html As String = _site.Get("Masked.aspx")
        ' The focus mask is appended after the author's own "this.select();" on the first GET and
        ' on postback. IE gets the event-only variant.
        Assert.Contains("onfocus=""this.select();MaskedTextBox_NS_FocusMask(event, &#39;Phone&#39;, &#39;(999) 999-9999&#39;);""", html)
        Assert.Contains("onfocus=""this.select();MaskedTextBox_NS_FocusMask(event, &#39;Phone&#39;, &#39;(999) 999-9999&#39;);""", _site.PostBack("Masked.aspx", html, Fields("Phone", "(555) 123-4567")))
        Assert.Contains("onfocus=""this.select();MaskedTextBox_IE_FocusMask(event);""", _site.Get("Masked.aspx", "", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)"))
    End Sub

    <Fact>
    Public Sub MessageBoxShowsThemedBoxAndRaisesClickOnPostback()
        Dim html As String = _site.Get("MsgBox.aspx")
        Assert.Contains("function messageBox(clientId, width, height, centered, theme)", html)
        Assert.Contains("var MB1_WinXP_cmdButton3 = new messageBoxButton(3, 'OK', null, null, null, 'mbButton');", html)
        Assert.Contains("var m_MB1 = new messageBox('MB1', 300, 120, true, MB1_WinXP);", html)
        Assert.Contains("m_MB1.show('Your name?<br />It\'s asked once.',44,'Question',1,1,'Ann',false,0,0,'',null,'MB1');", html)
        Assert.Contains("OnClick=""event.cancelBubble = true;m_MB1.show('Sure?',4,'Title',1,0,'',false,0,0,'','Ask','MB1');return false;""", System.Net.WebUtility.HtmlDecode(html))
        Assert.Contains("<input type=""hidden"" name=""MB1"" id=""MB1"" value="""" />", html)
        ' "4|Bob" posted with MB1 as the event target raises Click with Button4 and the typed text
        ' Bob.
        Dim back As String = _site.PostBack("MsgBox.aspx", html, Fields("MB1", "4|Bob", "__EVENTTARGET", "MB1"))
        Assert.Equal("Click=Button4;Clicked=Button4;Input=Bob;", LogOf(back))
        ' An empty value raises no Click.
        Assert.Equal("", LogOf(_site.PostBack("MsgBox.aspx", html, Fields("MB1", ""))))
        ' A value of "1" with no __EVENTTARGET still raises Button1 with empty input, so the
        ' posted value alone drives the click.
        Assert.Equal("Click=Button1;Clicked=Button1;Input=;", LogOf(_site.PostBack("MsgBox.aspx", html, Fields("MB1", "1"))))
    End Sub

    <Fact>
    Public Sub MessageBoxKeepsAPipeInTheTypedText()
        Dim html As String = _site.Get("MsgBox.aspx")
        ' The text is taken after the first pipe only, so "4|Bob|Ann" keeps "Bob|Ann" whole.
        Dim back As String = _site.PostBack("MsgBox.aspx", html, Fields("MB1", "4|Bob|Ann", "__EVENTTARGET", "MB1"))
        Assert.Equal("Click=Button4;Clicked=Button4;Input=Bob|Ann;", LogOf(back))
    End Sub

    <Fact>
    Public Sub HighlightShowsTheFileEncodedWithTheSiteHighlighter()
        Dim html As String = _site.Get("Highlight.aspx")
        ' The file's text is HTML-encoded inside the textarea, so a "</textarea>" in the source
        ' cannot close the element.
        Assert.Contains("<textarea style='height:100%' class='vb' name='code' id='code'>Module M" & vbLf & "    Dim s As String = &quot;&lt;/textarea&gt;&lt;b&gt;&amp;amp;&quot;", html)
        Assert.Contains("src='/highlight/highlight.js'", html)
        Assert.Contains("src='/highlight/vb.js'", html)
        Assert.Contains("dp.SyntaxHighlighter.HighlightAll('code');", html)
        ' highlight.js is the file LayOut copies from the 002_Demos site. It is checked to map
        ' dp.SyntaxHighlighter onto hljs.
        Dim shim As String = File.ReadAllText(Path.Combine(_site.Folder, "highlight/highlight.js"))
        Assert.Contains("dp.SyntaxHighlighter = {", shim)
        Assert.Contains("hljs.highlightElement(code)", shim)
    End Sub

    <Fact>
    Public Sub ScrollableListBoxSitsInItsScrollingDiv()
        Dim html As String = _site.Get("ListBox.aspx")
        Assert.Contains("function __ScrollableListBoxRefineHeightAndWidth(id)", html)
        Assert.Contains("__ScrollableListBoxRefineHeightAndWidth('L1');", html)
        ' Whitespace is allowed between the scrolling div and its select.
        Assert.Matches("<div style='overflow-x: auto;overflow-y: auto; width: 120px;height: 60px;' id='L1_div'>\s*<select[^>]*id=""L1""", html)
    End Sub

    <Fact>
    Public Sub SignNameCapturesStrokesAndGivesThemAsWmfHex()
        Dim html As String = _site.Get("Sign.aspx")
        Assert.Contains("<div id=""Canvas"" style=""background-color: white; width: 100px; height: 40px""></div>", html)
        Assert.Contains("src='./JS/SignatureCapture.js'", html)
        Assert.Contains(" load('txtCoords');}", html)
        ' A null cookie makes the postback start a new session, whose Set-Cookie is taken below.
        _site.Cookie = Nothing
        ' Two points plus a malformed "bad" entry and a trailing empty one are posted. Only the
        ' two points yield rectangles in the check below.
        Dim back As HostResponse = _site.Request("Sign.aspx", "", _site.FormOf(html, Fields("txtCoords", "3~4~1~1:10~12~1~1:bad:")))
        Dim hex As String = Regex.Match(LogOf(back.Text), "Hex=(\w*);").Groups(1).Value
        ' Every two hex digits become one byte, so a 24-digit string gives 12 bytes.
        Dim wmf As Byte() = New Byte(hex.Length \ 2 - 1) {}
        For i As Integer = 0 To wmf.Length - 1
            wmf(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
        Next
        ' A standard metafile header (type 1, 9 words, version 0x300), no placeable header.
        Assert.StartsWith("010009000003", hex)
        ' Its size in words, at offset 6, is the whole file; the last record is META_EOF.
        Assert.Equal(wmf.Length \ 2, BitConverter.ToInt32(wmf, 6))
        Assert.Equal("030000000000", hex.Substring(hex.Length - 12))
        ' META_RECTANGLE (0x041B): the background, then one per stroke point (bottom, right, top, left).
        Dim rects As New List(Of String)
        ' Records start after the 18-byte header. Each one begins with its size in words (Int32)
        ' and its function (UInt16), so the next record is words * 2 bytes on.
        Dim at As Integer = 18
        While at < wmf.Length
            Dim words As Integer = BitConverter.ToInt32(wmf, at)
            If BitConverter.ToUInt16(wmf, at + 4) = &H41B Then
                rects.Add(String.Join(",", BitConverter.ToInt16(wmf, at + 12), BitConverter.ToInt16(wmf, at + 10), BitConverter.ToInt16(wmf, at + 8), BitConverter.ToInt16(wmf, at + 6)))
            End If
            at += words * 2
        End While
        ' Read back as left, top, right, bottom, each point (x, y) gives a one-pixel rectangle to
        ' (x+1, y+1). For example, 3~4 gives "3,4,4,5".
        Assert.Equal(New String() {"0,0,100,40", "3,4,4,5", "10,12,11,13"}, rects.ToArray())
        ' View mode shows DisplayImage.aspx, which draws the strokes the page kept in the session.
        Assert.Contains("<img src ='DisplayImage.aspx' width=100 height=40 />", back.Text)
        ' Only the name=value part before ";" is kept. Sending it makes DisplayImage.aspx share
        ' the session Sign.aspx filled.
        _site.Cookie = back.Headers("Set-Cookie").Split(";"c)(0)
        Using png As New Drawing.Bitmap(New MemoryStream(_site.Request("DisplayImage.aspx").Body))
            Assert.Equal(New Drawing.Size(100, 40), png.Size)
            ' The point at (10, 12) is drawn black, while (11, 12) next to it stays white.
            Assert.Equal(Drawing.Color.Black.ToArgb(), png.GetPixel(10, 12).ToArgb())
            Assert.Equal(Drawing.Color.White.ToArgb(), png.GetPixel(11, 12).ToArgb())
        End Using
        ' This is reset so later tests on the shared fixture do not carry this session.
        _site.Cookie = Nothing
    End Sub

    <Fact>
    Public Sub SmartPhotoAlbumServesPlayerConfigSlidesAndPhotos()
        Dim html As String = _site.Get("Album.aspx")
        Assert.Contains("<iframe width=""100%"" height=""100%"" src=""http://127.0.0.1/Album.aspx?A1Iframe=true"">", html)
        Dim player As String = _site.Get("Album.aspx", "A1Iframe=true")
        Assert.Contains("var SPA_BASE = 'http://127.0.0.1/Album.aspx?A1Iframe=true&A1';", player)
        Assert.Contains("src=""http://127.0.0.1/Album.aspx?A1Iframe=true&A1slideshow3=1""", player)
        Assert.Contains("var SlideShow = {", _site.Get("Album.aspx", "A1Iframe=true&A1slideshow3=1"))
        Assert.Contains("SlideShow.start(SPA_BASE);", _site.Get("Album.aspx", "A1Iframe=true&A1startup=1"))
        Assert.Contains("<labels play=""Play""", _site.Get("Album.aspx", "A1Iframe=true&A1uiconfig=true"))
        Assert.Contains("<thumbs height=", _site.Get("Album.aspx", "A1Iframe=true&A1config=true"))
        Assert.Contains("#spaThumbs", _site.Get("Album.aspx", "A1Iframe=true&A1spaces=true"))
        Dim data As New Xml.XmlDocument
        data.LoadXml(_site.Get("Album.aspx", "A1Iframe=true&A1data=true"))
        Assert.Equal("True", data.SelectSingleNode("/data/player/@play").Value)
        Assert.Equal("1", data.SelectSingleNode("/data/slideData/slides/@end").Value)
        ' Slide 2's first image points back at the page with PhotoID=2 and thumb=true.
        Assert.Equal("http://127.0.0.1/Album.aspx?A1Iframe=true&A1data=true&A1ShowPhoto=true&A1PhotoID=2&thumb=true", data.SelectSingleNode("//slide[2]/images/image[1]").InnerText)
        Assert.Equal("Sea & sky", data.SelectSingleNode("//slide[1]/details").InnerText)
        Dim photo As HostResponse = _site.Request("Album.aspx", "A1ShowPhoto=true&A1PhotoID=1")
        Assert.Equal(New Byte() {1, 2, 3, 4}, photo.Body)
        ' The photo body is row 1's content bytes, and Content-Type starts with its type column.
        Assert.StartsWith("image/png", photo.Headers("Content-Type"))
        Assert.Equal(New Byte() {5}, _site.Request("Album.aspx", "A1ShowPhoto=true&A1PhotoID=2&thumb=true").Body)
        ' Each of these answers must start with the GIF signature.
        For Each key As String In New String() {"A1Logo=1", "A1Iframe=true&A1Mega=1", "A1Iframe=true&A1prgemp=1", "A1Iframe=true&A1prggrn=1"}
            Assert.Equal("GIF8", System.Text.Encoding.ASCII.GetString(_site.Request("Album.aspx", key).Body, 0, 4))
        Next
        Dim fromFile As String = _site.Get("AlbumXml.aspx", "A2Iframe=true&A2data=true")
        ' AlbumXml.aspx, using A2 keys, must report details "album.xml", which AlbumPage's table
        ' does not hold.
        Assert.Contains("<details>album.xml</details>", fromFile)
    End Sub

    <Fact>
    Public Sub SmartPhotoAlbumAnswersNotFoundForAnUnknownPhotoAndSizesEachThumb()
        ' PhotoID 3 matches no row, so the answer is status 404 rather than an empty body.
        Assert.Equal(404, _site.Request("Album.aspx", "A1ShowPhoto=true&A1PhotoID=3").Status)
        Dim data As New Xml.XmlDocument
        data.LoadXml(_site.Get("Album.aspx", "A1Iframe=true&A1data=true"))
        ' Both image entries of slide 1 carry size "4". That equals row 1's length column and
        ' content byte count, not its two-byte thumb.
        Assert.Equal("4", data.SelectSingleNode("//slide[1]/images/image[1]/@size").Value)
        Assert.Equal("4", data.SelectSingleNode("//slide[1]/images/image[2]/@size").Value)
    End Sub

    <Fact>
    Public Sub UploadDialogButtonOpensTheDialogWithItsSettingsInSession()
        Dim html As String = _site.Get("Upload.aspx")
        ' The button opens UploadDialog.aspx with Id=File1 in the query.
        Assert.Contains("<input type=""button"" value=""Browse..."" onClick=""var host = window.open('UploadDialog.aspx?Id=File1'", html)
    End Sub
End Class

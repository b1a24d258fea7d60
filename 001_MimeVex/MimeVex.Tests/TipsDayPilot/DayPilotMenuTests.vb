Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' DayPilotMenu on a page of the test site, its scripts from WebResource.axd, and the menu in
''' Chromium.
''' </summary>
Public Class DayPilotMenuTests
    ''' <summary>
    ''' Asks the test site's host for a page as a GET and fails unless element 0 of the answer is
    ''' status 200. It then decodes element 2, the body, as UTF-8.
    ''' </summary>
    Private Shared Function Fetch(ByVal page As String, ByVal query As String) As String
        Dim r As Object() = TipSite.Host().Answer(page, query, Nothing, Nothing, TipSite.UserAgent)
        Assert.Equal(200, CInt(r(0)))
        Return System.Text.Encoding.UTF8.GetString(CType(r(2), Byte()))
    End Function

    ''' <summary>
    ''' The page with each WebResource.axd include replaced by the script it serves.
    ''' </summary>
    Private Shared Function PageWithScripts() As String
        Dim html As String = Fetch("Menu.aspx", "")
        ' Each include's query is HTML-encoded in the src attribute and is decoded before it goes
        ' to WebResource.axd. The page must have exactly two includes.
        Dim includes As MatchCollection = Regex.Matches(html, "<script src=""/WebResource\.axd\?([^""]+)"" type=""text/javascript""></script>")
        Assert.Equal(2, includes.Count)
        For Each m As Match In includes
            Dim js As String = Fetch("WebResource.axd", HttpUtility.HtmlDecode(m.Groups(1).Value))
            ' The whole tag is swapped for an inline script holding the fetched code.
            html = html.Replace(m.Value, "<script type=""text/javascript"">" & js & "</script>")
        Next
        Return html
    End Function

    <Fact>
    Public Sub MenuRendersItsItemsAndServesItsScripts()
        Dim html As String = PageWithScripts()
        Assert.Contains("var DayPilotMenu = {", html)
        Assert.Contains("var DayPilotCommon = {", html)
        ' A lazy match up to the first closing div, which gives the menu's own markup.
        Dim menu As String = Regex.Match(html, "<div id=""Menu1"".*?</div>", RegexOptions.Singleline).Value
        Assert.Contains("display:none;", menu)
        Assert.Matches("<a href=""/open.aspx"" target=""_blank""[^>]*>Open</a>", menu)
        ' Quotes in the item's inline script come out as &#39; inside the attribute.
        Assert.Contains("var command = &#39;say&#39;; document.getElementById(&#39;said&#39;)", menu)
        ' The separator puts a border on the next item only.
        Assert.Matches("<a onclick=""DayPilotMenu.click\(this, &#39;delete&#39;, &#39;PostBack&#39;\); return false;"" href=""#"" title=""Remove it"" style=""[^""]*border-top:1px solid #ACA899;"">Delete</a>", menu)
        Assert.Matches("DayPilotMenu.click\(this, &#39;refresh&#39;, &#39;CallBack&#39;\); return false;"" href=""#"" style=""[^""]*white-space:nowrap;"">Refresh", menu)
        Assert.Contains("var menu1 = new DayPilotMenu.Menu('Menu1');", html)
        Assert.Contains("menu1.zIndex = 20;", html)
    End Sub

    ''' <summary>
    ''' The mouse moves to (50,60) before show, so the menu opens there with display block and
    ''' z-index 20. The second link runs its inline command, which writes to said and hides the
    ''' menu. The third hands delete and PostBack to the source's onMenuClick, and a mousedown
    ''' elsewhere hides the menu again. The log goes into out for the check.
    ''' </summary>
    <Fact>
    Public Sub MenuShowsAtTheMouseAndHandsCommandsToTheSource()
        Dim script As String =
            "<div id=""said""></div><div id=""out""></div><script>" &
            "var log = [], div = document.getElementById('Menu1');" &
            "var source = { name: 'Meeting', onMenuClick: function (s, c, a) { log.push('click=' + s.name + ',' + c + ',' + a); } };" &
            "document.dispatchEvent(new MouseEvent('mousemove', {clientX: 50, clientY: 60, bubbles: true}));" &
            "menu1.show(source);" &
            "log.push('shown=' + div.style.display + ',' + div.style.left + ',' + div.style.top + ',' + div.style.zIndex);" &
            "div.getElementsByTagName('a')[1].click();" &
            "log.push('said=' + document.getElementById('said').innerHTML + ',' + div.style.display);" &
            "menu1.show(source); div.getElementsByTagName('a')[2].click(); log.push('after=' + div.style.display);" &
            "menu1.show(source); document.body.dispatchEvent(new MouseEvent('mousedown', {bubbles: true}));" &
            "log.push('outside=' + div.style.display);" &
            "document.getElementById('out').textContent = log.join(';');" &
            "</script></body>"
        Dim html As String = PageWithScripts()
        ' The script replaces the page's last </body> and brings its own, so it runs after the
        ' menu and its scripts are set up.
        Dim dom As String = TipSite.RunInChromium(html.Substring(0, html.LastIndexOf("</body>")) & script)
        Assert.Equal("shown=block,50px,60px,20;said=say:Meeting,none;click=Meeting,delete,PostBack;after=none;outside=none", TipSite.Result(dom, "out"))
    End Sub
End Class

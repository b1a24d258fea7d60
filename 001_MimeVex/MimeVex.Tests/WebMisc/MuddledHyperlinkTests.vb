Imports System.Text.RegularExpressions

Namespace WebMisc

    ''' <summary>
    ''' This class shares the "site" collection fixture with the other web test classes.
    ''' </summary>
    <Collection("site")> Public Class MuddledHyperlinkTests
        ''' <summary>
        ''' The address mixes +, ', \, @ and a query string, so each scrambler has to carry
        ''' characters that need escaping in both URLs and script.
        ''' </summary>
        Private Const Address As String = "mailto:jo+news'x\y@example.com?subject=Hi"
        Private ReadOnly _site As SiteFixture

        Public Sub New(ByVal site As SiteFixture)
            _site = site
        End Sub

        ''' <summary>Runs the registered un-scramblers and the onClick in node; returns the address it navigates to.</summary>
        Private Shared Function Navigate(ByVal html As String) As String
            ' A stub window whose location.href the onClick code sets; Node then prints it.
            Dim js As New Text.StringBuilder("var window={location:{href:''}};")
            ' Collects, in page order, every script block that defines a function named f followed
            ' by 32 hex digits, so that chained un-scramblers exist before onClick calls them.
            For Each m As Match In Regex.Matches(html, "<script type=""text/javascript"">\s*(function f[0-9a-f]{32}\(.*?)</script>", RegexOptions.Singleline)
                js.AppendLine(m.Groups(1).Value)
            Next
            ' The link must put its target in onClick with href="#"; the attribute is HTML-decoded
            ' before it is run.
            Dim link As Match = Regex.Match(html, "<a [^>]*onClick=""([^""]*)""[^>]*href=""#""", RegexOptions.IgnoreCase)
            Assert.True(link.Success, html)
            js.AppendLine(System.Web.HttpUtility.HtmlDecode(link.Groups(1).Value))
            js.Append("console.log(window.location.href);")
            Return NodeJs.Run(js.ToString())
        End Function

        Private Function Query(ByVal methods As String) As String
            ' The address is URL-encoded so that + and ' survive the query string; m is a
            ' comma-separated list of scrambler numbers.
            Return "u=" & System.Web.HttpUtility.UrlEncode(Address) & "&m=" & methods
        End Function

        <Fact> Public Sub EachScramblerIsUndoneInTheBrowser()
            For k As Integer = 0 To 9
                Dim html As String = _site.Plain.Get("Link.aspx", Query(k.ToString()), WebHost.Chrome).Text
                ' Only the rendered anchor is searched, and it must not show the plain domain.
                Assert.DoesNotContain("example.com", Regex.Match(html, "<a .*?</a>").Value)
                Assert.Equal(Address, Navigate(html))
            Next
        End Sub

        <Fact> Public Sub ChainedScramblersAreUndoneInOrderAndSurviveAPostBack()
            ' All ten methods are chained in a shuffled order, so each must be undone in the
            ' reverse of the order it was applied.
            Dim q As String = Query("2,9,5,0,6,8,3,7,4,1")
            Dim html As String = _site.Plain.Get("Link.aspx", q, WebHost.Chrome).Text
            Assert.Equal(Address, Navigate(html))
            ' The address travels encrypted in the view state and comes back on the postback.
            Dim viewState As String = Regex.Match(html, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value
            ' Decoding the view state from Base64 must not reveal the domain in plain text.
            Assert.DoesNotContain("example.com", Text.Encoding.UTF8.GetString(Convert.FromBase64String(viewState)))
            ' The postback sends only the view state; because LinkPage sets NavigateUrl only on
            ' the first load, the address can only come back from view state.
            Dim again As String = _site.Plain.Post("Link.aspx", q, WebHost.Chrome, "__VIEWSTATE=" & System.Web.HttpUtility.UrlEncode(viewState), Nothing).Text
            Assert.Equal(Address, Navigate(again))
        End Sub
    End Class
End Namespace

Namespace WebMisc

    ''' <summary>Sets the link from the query: u (address), m (scramblers, comma separated).</summary>
    Public Class LinkPage
        Inherits System.Web.UI.Page

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim link As Web.UI.MuddledHyperlink.MuddledHyperlink = CType(FindControl("link"), Web.UI.MuddledHyperlink.MuddledHyperlink)
            If Not IsPostBack Then link.NavigateUrl = Request.QueryString("u")
            ' Every entry of m must parse as an integer, and their count, converted with CByte,
            ' becomes ObscuringIterations.
            Dim methods As String() = Request.QueryString("m").Split(","c)
            link.ObscuringIterations = CByte(methods.Length)
            Dim steps(methods.Length - 1) As Integer
            For i As Integer = 0 To methods.Length - 1
                steps(i) = Integer.Parse(methods(i))
            Next
            ' ScrambleMethod is non-public, so it is set through reflection, and it is set again
            ' on every request, postbacks included.
            GetType(Web.UI.MuddledHyperlink.MuddledHyperlink).GetProperty("ScrambleMethod", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(link, steps, Nothing)
        End Sub
    End Class

End Namespace

Imports System.Drawing
Imports System.Text.RegularExpressions
Imports MimeVex.Tests.Upload

''' <summary>
''' The web jobs on GoWebSite's page, each test in its own session: postback and NoPost
''' gestures, the image endpoint, edit commands, the overview, menus/tooltips/part infos.
''' Node A (blue, a TipNode) is at doc 20,20 (view 30,30); node B (red) at doc 200,150.
''' </summary>
Public Class GoWebSiteTests

    Private Const ViewId As String = "__GoPage_aspx_view"
    Private Const OverviewId As String = "__GoPage_aspx_ov"

    Private Shared Function ImageSrc(ByVal html As String, ByVal id As String) As String
        Dim m As Match = Regex.Match(html, "<img id=""" & id & """ src=""([^""]*)""")
        Assert.True(m.Success, html)
        Return System.Web.HttpUtility.HtmlDecode(m.Groups(1).Value)
    End Function

    Private Shared Function Fetch(ByVal site As GoWebSite, ByVal url As String) As HostResponse
        Dim q As Integer = url.IndexOf("?"c)
        Return site.Request(url.Substring(0, q), url.Substring(q + 1))
    End Function

    <Fact>
    Public Sub AViewOnAPageShowsTheImageAndTakesPostBacks()
        Dim site As New GoWebSite()
        Dim html As String = site.Request("GoPage.aspx", "").Text
        Assert.Contains("var goview_view=new Object();", html)
        Assert.Contains("goview_view.Cursors = new Array(", html)
        Assert.Contains("goInit('view','view','" & ViewId & "',false,'GoWebImage.aspx','',(typeof goview_view", html)
        Assert.Contains("function goInit(", html)
        Assert.Contains("__doPostBack", html)
        Dim src As String = ImageSrc(html, "view")
        Assert.Equal("GoWebImage.aspx?GoView=" & ViewId & "&r=0", src)

        Dim img As HostResponse = Fetch(site, src)
        Assert.Equal("image/x-png", img.Headers("Content-Type"))
        Using bmp As Bitmap = GoWebSite.ToBitmap(img)
            Assert.Equal(New Size(400, 300), bmp.Size)
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(50, 40).ToArgb())
        End Using

        ' A click on A, a double click, a context click, then a drag of B.
        html = site.PostBack(html, "view", "e=click&x=40&y=40").Text
        html = site.PostBack(html, "view", "e=click&x=40&y=40&dbl=1").Text
        html = site.PostBack(html, "view", "e=click&x=40&y=40&b=2097152").Text
        html = site.PostBack(html, "view", "e=click&sx=230&sy=175&x=330&y=195").Text
        Assert.True(html.Contains("started;single HandRectangle;double HandRectangle;context HandRectangle;moved;"), html)
        Assert.Contains("r=4", ImageSrc(html, "view"))
        ' The overview's rectangle (the observed extent at 1/8 scale) gets the move cursor.
        Assert.Contains("goview_ov.Cursors = new Array(0,11,11,46,33,'',0,10,10,48,35,'move');", html)
        Dim st As String() = site.State()(ViewId)
        Assert.Equal("300,170", st(6))
        Using bmp As Bitmap = GoWebSite.ToBitmap(Fetch(site, ImageSrc(html, "view")))
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(340, 195).ToArgb())
            Assert.NotEqual(Color.Red.ToArgb(), bmp.GetPixel(215, 165).ToArgb())
        End Using
        ' A new GET of the page finds the view in the session: no second start.
        Assert.DoesNotContain("started;single HandRectangle;double HandRectangle;context HandRectangle;moved;started", site.Request("GoPage.aspx", "").Text)
    End Sub

    <Fact>
    Public Sub TheImageEndpointReplaysEventsAndServesImagesAndData()
        Dim site As New GoWebSite()
        Dim html As String = site.Request("GoPage.aspx", "nopost=1").Text
        Assert.Contains("goInit('view','view','" & ViewId & "',true,", html)
        ' A NoPost drag of B: the handler replays it and answers with the new image.
        Dim r As HostResponse = site.Request("GoWebImage.aspx", "GoView=" & ViewId & "&go=1&e=click&sx=230&sy=175&x=330&y=195&r=7")
        Using bmp As Bitmap = GoWebSite.ToBitmap(r)
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(340, 195).ToArgb())
        End Using
        Assert.Equal("300,170", site.State()(ViewId)(6))
        ' The data it stored comes back as script, for the view's arrays and goAfterLoad.
        Dim data As HostResponse = site.Request("GoWebImage.aspx", "GoViewData=" & ViewId)
        Assert.Equal("text/javascript", data.Headers("Content-Type"))
        Assert.StartsWith("goview_view.Cursors = new Array(", data.Text.TrimStart(ChrW(&HFEFF)))
        Assert.EndsWith("goAfterLoad('view',true);" & vbLf, data.Text)
        ' A double click as separate down/up requests, with Shift and Control.
        site.Request("GoWebImage.aspx", "GoView=" & ViewId & "&go=1&e=down&x=40&y=40&m=3")
        site.Request("GoWebImage.aspx", "GoView=" & ViewId & "&go=1&e=up&x=40&y=40&m=3&dbl=1")
        ' B stays selected from its drag; Control adds A.
        Assert.Equal("2", site.State()(ViewId)(3))
        ' The page class serves the same; image= takes scale, position and size.
        Assert.Equal(site.Request("GoWebImage.aspx", "GoViewData=" & ViewId).Text, site.Request("ImagePage.aspx", "GoViewData=" & ViewId).Text)
        Using bmp As Bitmap = GoWebSite.ToBitmap(site.Request("ImagePage.aspx", "GoView=" & ViewId & "&image=1&scale=2&x=20&y=20&width=100&height=80"))
            Assert.Equal(New Size(100, 80), bmp.Size)
            ' doc (30,30) and (65,40) lie in A; (69.5,59.5) below it
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(20, 20).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(90, 40).ToArgb())
            Assert.NotEqual(Color.Blue.ToArgb(), bmp.GetPixel(99, 79).ToArgb())
        End Using
        ' No view for an unknown id: an empty answer.
        Assert.Empty(site.Request("GoWebImage.aspx", "GoView=nosuchview").Body)
    End Sub

    <Fact>
    Public Sub EditCommandsUseTheSessionClipboardAndUndo()
        Dim site As New GoWebSite()
        Dim html As String = site.Request("GoPage.aspx", "").Text
        html = site.PostBack(html, "view", "e=click&x=40&y=40").Text
        html = site.PostBack(html, "view", "e=evt&n=DoCopy").Text
        Assert.Equal("1", site.State()("clip")(1))
        html = site.PostBack(html, "view", "e=evt&n=DoPaste").Text
        Assert.Equal("3", site.State()(ViewId)(2))
        html = site.PostBack(html, "view", "e=evt&n=DoDelete").Text
        Assert.Equal("2", site.State()(ViewId)(2))
        html = site.PostBack(html, "view", "e=evt&n=DoUndo").Text
        Assert.Equal("3", site.State()(ViewId)(2))
        html = site.PostBack(html, "view", "e=evt&n=DoRedo").Text
        Assert.Equal("2", site.State()(ViewId)(2))
        ' Cut B: the clipboard holds B, the document A alone.
        html = site.PostBack(html, "view", "e=click&x=230&y=175").Text
        html = site.PostBack(html, "view", "e=evt&n=DoCut").Text
        Dim st As Dictionary(Of String, String()) = site.State()
        Assert.Equal("1", st(ViewId)(2))
        Assert.Equal("20,20", st(ViewId)(5))
        Assert.Equal("1", st("clip")(1))
    End Sub

    <Fact>
    Public Sub TheOverviewScrollsItsObservedView()
        Dim site As New GoWebSite()
        Dim html As String = site.Request("GoPage.aspx", "nopost=1").Text
        Dim before As String = site.State()(ViewId)(4)
        Assert.Equal("0,0", before)
        ' The overview (1/8 scale) follows a change in the observed view: B moves right.
        Using bmp As Bitmap = GoWebSite.ToBitmap(site.Request("GoWebImage.aspx", "GoView=" & OverviewId & "&r=1"))
            Assert.True(IsRed(bmp.GetPixel(38, 30)))
        End Using
        site.Request("GoWebImage.aspx", "GoView=" & ViewId & "&go=1&e=click&sx=230&sy=175&x=330&y=195")
        Using bmp As Bitmap = GoWebSite.ToBitmap(site.Request("GoWebImage.aspx", "GoView=" & OverviewId & "&r=2"))
            Assert.False(IsRed(bmp.GetPixel(38, 30)))
            Assert.True(IsRed(bmp.GetPixel(50, 33)))
        End Using
        ' Dragging the rectangle (view 10..58) right by 30 pixels scrolls 240 units.
        site.Request("GoWebImage.aspx", "GoView=" & OverviewId & "&go=1&e=click&sx=30&sy=30&x=60&y=30")
        Assert.Equal("240,0", site.State()(ViewId)(4))
        ' A click on the overview's background centres the rectangle there.
        site.Request("GoWebImage.aspx", "GoView=" & OverviewId & "&go=1&e=click&x=150&y=100")
        Assert.Equal("930,580", site.State()(ViewId)(4))
        ' The observed view's image shows the scrolled part: A is gone.
        Using bmp As Bitmap = GoWebSite.ToBitmap(site.Request("GoWebImage.aspx", "GoView=" & ViewId & "&r=9"))
            Assert.NotEqual(Color.Blue.ToArgb(), bmp.GetPixel(50, 40).ToArgb())
        End Using
        ' A postback page takes the scrolled view from the session.
        html = site.Request("GoPage.aspx", "").Text
        Assert.Equal("930,580", site.State()(ViewId)(4))
    End Sub

    <Fact>
    Public Sub MenusTooltipsAndPartInfosComeFromTheObjects()
        Dim site As New GoWebSite()
        Dim html As String = site.Request("GoPage.aspx", "").Text
        Assert.Contains("goview_view.Cursors = new Array(0,30,30,60,30,'pointer');", html)
        Assert.Contains(",0,30,30,60,30,'tip A');", html)
        Assert.Contains("goview_view.Menus = new Array(0,30,30,60,30,'0');", html)
        Assert.Contains("go_[0]=new Array('',new Array('Hit',11,'TipNode.Hit'));", html)
        Assert.Contains("go_[0]={ID:'A',Text:'node A'};", html)
        ' The menu item's click (flag 8) calls the object's server method.
        html = site.PostBack(html, "view", "e=evt&n=TipNode.Hit&x=40&y=40").Text
        Assert.EndsWith("hit;", site.State()("log")(1))
        ' Elsewhere there is no TipNode to call.
        html = site.PostBack(html, "view", "e=evt&n=TipNode.Hit&x=330&y=260").Text
        Assert.EndsWith("hit;", site.State()("log")(1))
        Assert.DoesNotContain("hit;hit;", site.State()("log")(1))
    End Sub

    Private Shared Function IsRed(ByVal c As Color) As Boolean
        Return c.R > 200 AndAlso c.G < 60 AndAlso c.B < 60
    End Function

End Class

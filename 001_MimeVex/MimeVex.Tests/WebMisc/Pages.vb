Imports System.Web.UI
Imports MimeVex.Web.UI

Namespace WebMisc

    ''' <summary>Renders the bars, then drives them as a long request would.</summary>
    Public Class ProgressPage
        Inherits Page

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            MyBase.Render(writer)
            Dim bar As Processer.TextProgressor = CType(FindControl("bar"), Processer.TextProgressor)
            Dim blocks As Processer.ImageBlockProgressor = CType(FindControl("blocks"), Processer.ImageBlockProgressor)
            Dim lbl As Processer.Label = CType(FindControl("lbl"), Processer.Label)
            bar.Start(100, 2)
            bar.AdvanceTo(40)
            bar.Advance()
            bar.AdvanceTo(130)
            lbl.Update("it's ""done""" & vbLf & "</script>\")
            blocks.AdvanceTo(50)
            bar.Reset()
            bar.End(True)
            blocks.End("Next.aspx")
        End Sub
    End Class

    ''' <summary>Sets the player from the query: type, version, url, text.</summary>
    Public Class PlayerPage
        Inherits Page

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim p As MediaObjects.WebPlayer = CType(FindControl("player"), MediaObjects.WebPlayer)
            p.MediaUrl = Request.QueryString("url")
            p.PlayerType = CType([Enum].Parse(GetType(MediaObjects.WebPlayer.TypeOfPlayer), Request.QueryString("type")), MediaObjects.WebPlayer.TypeOfPlayer)
            If Request.QueryString("version") IsNot Nothing Then
                p.PlayerVersion = CType([Enum].Parse(GetType(MediaObjects.WebPlayer.VersionOfAutoPlayer), Request.QueryString("version")), MediaObjects.WebPlayer.VersionOfAutoPlayer)
            End If
            If Request.QueryString("text") IsNot Nothing Then p.DisplayText = Request.QueryString("text")
        End Sub
    End Class

    ''' <summary>Sets the link from the query: u (address), m (scramblers, comma separated).</summary>
    Public Class LinkPage
        Inherits Page

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim link As MuddledHyperlink.MuddledHyperlink = CType(FindControl("link"), MuddledHyperlink.MuddledHyperlink)
            If Not IsPostBack Then link.NavigateUrl = Request.QueryString("u")
            Dim methods As String() = Request.QueryString("m").Split(","c)
            link.ObscuringIterations = CByte(methods.Length)
            Dim steps(methods.Length - 1) As Integer
            For i As Integer = 0 To methods.Length - 1
                steps(i) = Integer.Parse(methods(i))
            Next
            GetType(MuddledHyperlink.MuddledHyperlink).GetProperty("ScrambleMethod", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(link, steps, Nothing)
        End Sub
    End Class

    ''' <summary>Writes "changed:value" when the slider raises ValueChanged.</summary>
    Public Class SliderPage
        Inherits Page

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            AddHandler CType(FindControl("slider"), RichSlider).ValueChanged, AddressOf Changed
        End Sub

        Private Sub Changed(ByVal sender As Object, ByVal e As EventArgs)
            Response.Write("changed:" & CType(sender, RichSlider).Value.ToString(Globalization.CultureInfo.InvariantCulture))
        End Sub
    End Class
End Namespace

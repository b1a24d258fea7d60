Imports System.Web.UI
Imports MimeVex.Web.UI

Namespace WebMisc

    ''' <summary>Renders the bars, then drives them as a long request would.</summary>
    Public Class ProgressPage
        Inherits Page

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' The page renders first, so the progress calls below write their scripts after the
            ' markup; ProcesserTests checks that each call arrives in its own flush.
            MyBase.Render(writer)
            Dim bar As Processer.TextProgressor = CType(FindControl("bar"), Processer.TextProgressor)
            Dim blocks As Processer.ImageBlockProgressor = CType(FindControl("blocks"), Processer.ImageBlockProgressor)
            Dim lbl As Processer.Label = CType(FindControl("lbl"), Processer.Label)
            ' Starts with a maximum of 100 and a step of 2, moves to 40, then one Advance gives
            ' 41, and 130 is sent as set(100).
            bar.Start(100, 2)
            bar.AdvanceTo(40)
            bar.Advance()
            bar.AdvanceTo(130)
            ' The label text holds an apostrophe, double quotes, a newline, a closing script tag
            ' and a backslash, all of which the label must escape.
            lbl.Update("it's ""done""" & vbLf & "</script>\")
            blocks.AdvanceTo(50)
            ' Reset comes before End, so the bar is emitted as stop and set(0) before its final
            ' stop.
            bar.Reset()
            bar.End(True)
            blocks.End("Next.aspx")
        End Sub
    End Class

    ''' <summary>Writes "changed:value" when the slider raises ValueChanged.</summary>
    Public Class SliderPage
        Inherits Page

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            ' The handler is attached in OnInit, so it is in place before postback processing
            ' raises ValueChanged.
            AddHandler CType(FindControl("slider"), RichSlider).ValueChanged, AddressOf Changed
        End Sub

        Private Sub Changed(ByVal sender As Object, ByVal e As EventArgs)
            ' Invariant culture keeps the number format independent of the server's culture.
            Response.Write("changed:" & CType(sender, RichSlider).Value.ToString(Globalization.CultureInfo.InvariantCulture))
        End Sub
    End Class
End Namespace

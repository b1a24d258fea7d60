Imports System.Text.RegularExpressions
Imports MimeVex.Web.UI.Processer

Namespace WebMisc

    <Collection("site")> Public Class ProcesserTests
        Private ReadOnly _site As SiteFixture

        Public Sub New(ByVal site As SiteFixture)
            _site = site
        End Sub

        <Fact> Public Sub BarsAndLabelStreamTheirScriptsWhileTheRequestRuns()
            Dim r As HostResponse = _site.Modern.Get("Progress.aspx", "", WebHost.Chrome)
            Dim html As String = r.Text
            ' The bar markup goes out before the first call, each call in its own flush.
            Assert.True(r.Chunks.Count >= 8, String.Join("|", r.Chunks))
            Assert.Contains("id=""bar_fill""", r.Chunks(0) & r.Chunks(1))
            Assert.True(html.IndexOf("<html>") < html.IndexOf("bar_fill"))
            Assert.Contains("wp_bar.start(100,2);", html)
            Assert.Contains("wp_bar.set(40);", html)
            Assert.Contains("wp_bar.set(41);", html)
            Assert.Contains("wp_bar.set(100);", html)
            Assert.Contains("wp_blocks.set(50);", html)
            ' The text template keeps its placeholders for the client script to fill in;
            ' ScriptsRunInNode shows it rendered as "25 of 100 (25%)".
            Assert.Contains("text:'#wp_progress# of 100 (#wp_percent#%)'", html)
            ' 60 wide, border 2: 56 inner pixels hold five 10-pixel blocks, the first at the left edge.
            Assert.Contains("id=""blocks_b4""", html)
            Assert.DoesNotContain("blocks_b5", html)
            Assert.Matches("id=""blocks_b0""[^>]*left:0px", html)
            ' The label escapes the apostrophe, the double quotes, the newline, "</" and the
            ' backslash so the text is safe inside a single-quoted JavaScript string.
            Assert.Contains("document.getElementById('lbl_wl').innerHTML='it\'s \""done\""\n<\/script>\\';", html)
            ' End(True) emits stop, a jump to max, and then a branch pair on the literals false
            ' and true.
            Assert.Matches("wp_bar\.stop\(\);wp_bar\.set\(wp_bar\.max\);if\(false\).*else if\(true\)", html)
            Assert.Matches("wp_blocks\.stop\(\);.*if\(true\)\{window\.location\.href='Next\.aspx';\}", html)
            ' The Reset output (stop, then set(0)) comes after set(40), in call order.
            Assert.True(html.IndexOf("wp_bar.set(40);") < html.IndexOf("wp_bar.stop();wp_bar.set(0);"))
        End Sub

        <Fact> Public Sub UnknownBrowserGetsOnlyTheAltImage()
            ' The Plain host, even with the Chrome user agent, gets only the fallback image and
            ' none of the bar or label scripts.
            Dim html As String = _site.Plain.Get("Progress.aspx", "", WebHost.Chrome).Text
            Assert.Contains("<img src=""old.gif""", html)
            Assert.DoesNotContain("wp_bar", html)
            Assert.DoesNotContain("lbl_wl", html)
        End Sub

        <Fact> Public Sub ScriptsRunInNode()
            ' The streamed scripts, run in order against a small DOM, leave the bar hidden and the
            ' blocks full before the forward.
            Dim html As String = _site.Modern.Get("Progress.aspx", "", WebHost.Chrome).Text
            Dim scripts As New Text.StringBuilder
            ' Extracts the script bodies that sit between the HTML comment markers, in page order.
            For Each m As Match In Regex.Matches(html, "<script type='text/javascript'><!--(.*?)//--></script>", RegexOptions.Singleline)
                scripts.AppendLine(m.Groups(1).Value)
            Next
            ' In the fake DOM, getElementById creates an element the first time its id is asked
            ' for, so every id the scripts touch exists.
            Dim js As String = "var els={};function mk(id){return els[id]||(els[id]={id:id,style:{},innerHTML:''});}" & _
                "var document={getElementById:mk};var window={location:{href:''}};var timers=[];" & _
                "function setInterval(f,t){timers.push(f);return timers.length;}function clearInterval(){}" & vbLf & _
                scripts.ToString() & vbLf & _
                "wp_bar.set(25);var t=els['bar_text'].innerHTML,w=els['bar_fill'].style.width;" & _
                "console.log([t,w,els['bar'].style.display,els['blocks_b4'].style.visibility,window.location.href,els['lbl_wl'].innerHTML].join('|'));"
            ' After set(25) the text reads "25 of 100 (25%)" and the fill is 50px wide; the
            ' earlier stop hid the bar, the blocks are visible, the forward went to Next.aspx, and
            ' the label shows its text unescaped.
            Assert.Equal("25 of 100 (25%)|50px|none|visible|Next.aspx|it's ""done""" & vbLf & "</script>\", NodeJs.Run(js))
        End Sub

        <Fact> Public Sub PixelConverterReadsAndWritesPixels()
            Dim c As New PixelConverter()
            ' The "px" suffix is read case-insensitively, so "120PX" gives 120, and an empty
            ' string gives 0.
            Assert.Equal(120, c.ConvertFrom(Nothing, Globalization.CultureInfo.InvariantCulture, "120PX"))
            Assert.Equal(0, c.ConvertFrom(""))
            Assert.Equal("120px", c.ConvertTo(Nothing, Globalization.CultureInfo.InvariantCulture, 120, GetType(String)))
            ' A value that is not a number, such as "x", is rejected with an ArgumentException.
            Assert.Throws(Of ArgumentException)(Function() c.ConvertTo(Nothing, Nothing, "x", GetType(String)))
        End Sub

        <Fact> Public Sub DesignerPreviewFillsAQuarter()
            ' Without an HttpContext the controls render their static preview.
            Dim bar As New TextProgressor With {.Width = 104, .BorderWidth = 2, .Direction = Direction.RightToLeft}
            Dim sw As New StringWriter
            bar.RenderControl(New System.Web.UI.HtmlTextWriter(sw))
            Assert.Contains("top:0px;left:75px;width:25px;height:16px", sw.ToString())
            Assert.Contains("25%", sw.ToString())
        End Sub
    End Class

    Friend Module NodeJs
        ''' <summary>Runs a script with node and returns what it printed, trimmed.</summary>
        Function Run(ByVal script As String) As String
            ' The script goes in through standard input, and all three streams are redirected so
            ' Node's output and errors can be read.
            Dim psi As New Diagnostics.ProcessStartInfo("node") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
            Using p As Diagnostics.Process = Diagnostics.Process.Start(psi)
                p.StandardInput.Write(script)
                p.StandardInput.Close()
                Dim out As String = p.StandardOutput.ReadToEnd()
                Dim err As String = p.StandardError.ReadToEnd()
                p.WaitForExit()
                ' A non-zero exit code throws with Node's error output as the message.
                If p.ExitCode <> 0 Then Throw New Exception(err)
                ' Only trailing line feeds are trimmed, so whitespace inside the printed value is
                ' kept.
                Return out.TrimEnd(ControlChars.Lf)
            End Using
        End Function
    End Module
End Namespace

Imports System.Diagnostics
Imports System.Text.RegularExpressions

Namespace RapidSpell

    ''' <summary>
    ''' The client halves of the popup and inline checks in headless Chromium: each Browser*.aspx
    ''' page of the test site drives its check and writes the steps into &lt;pre id="result"&gt;.
    ''' </summary>
    Public Class RapidSpellBrowserTests

        Private Shared Function Run(ByVal page As String) As String
            Dim profile As String = Path.Combine(Path.GetTempPath(), "rsprofile" & Guid.NewGuid().ToString("N"))
            Dim info As New ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-popup-blocking --user-data-dir=" & _
                profile & " --virtual-time-budget=15000 --dump-dom " & SiteHost.Serve() & page)
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            info.RedirectStandardError = True
            Using p As Process = Process.Start(info)
                p.BeginErrorReadLine()
                Dim dom As String = p.StandardOutput.ReadToEnd()
                p.WaitForExit(60000)
                Try
                    Directory.Delete(profile, True)
                Catch
                End Try
                Dim m As Match = Regex.Match(dom, "<pre id=""result"">([^<]*)</pre>")
                Return m.Groups(1).Value
            End Using
        End Function

        <Fact>
        Public Sub PopupCheckReturnsCorrectedText()
            Assert.Equal("errors 3 sentense:sentence" & vbLf & "alert The Spelling Check Is Complete." & vbLf & _
                "text This sentence has the error and the other.", Run("BrowserPopup.aspx"))
        End Sub

        <Fact>
        Public Sub InlineMenuCorrectsMarkedWords()
            Assert.Equal("errors 3" & vbLf & "state edit" & vbLf & "text Hello there, the end the", Run("BrowserInline.aspx"))
        End Sub
    End Class
End Namespace

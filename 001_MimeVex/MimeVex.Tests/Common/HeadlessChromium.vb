Imports System.Diagnostics

''' <summary>
''' Test helper: a page in headless Chromium (own throwaway profile).
''' </summary>
Public Module HeadlessChromium
    ''' <summary>
    ''' The document at url after its scripts (and the timers within budget milliseconds) have run.
    ''' </summary>
    Public Function DumpDom(ByVal url As String, ByVal budget As Integer) As String
        Dim profile As String = Path.Combine(Path.GetTempPath(), "mimevex-chromium-" & Guid.NewGuid().ToString("N"))
        Dim info As New ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-popup-blocking --user-data-dir=" & _
            profile & " --virtual-time-budget=" & budget & " --dump-dom " & url)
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
            Return dom
        End Using
    End Function
End Module

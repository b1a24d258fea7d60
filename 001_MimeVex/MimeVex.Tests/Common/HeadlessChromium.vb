Imports System.Diagnostics

''' <summary>
''' Test helper: a page in headless Chromium (own throwaway profile).
''' </summary>
Public Module HeadlessChromium
    ''' <summary>
    ''' The document at url after its scripts (and the timers within budget milliseconds of virtual
    ''' time) have run. The browser reaches nothing but 127.0.0.1 and files (no name lookups, no
    ''' background traffic).
    ''' </summary>
    Public Function DumpDom(ByVal url As String, Optional ByVal budget As Integer = 3000) As String
        Dim profile As String = Path.Combine(Path.GetTempPath(), "mimevex-chromium-" & Guid.NewGuid().ToString("N"))
        Dim info As New ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-popup-blocking --disable-background-networking --disable-component-update --disable-sync --no-first-run --disable-default-apps --disable-extensions ""--host-resolver-rules=MAP * ~NOTFOUND , EXCLUDE 127.0.0.1"" --allow-file-access-from-files --user-data-dir=" & _
            profile & " --virtual-time-budget=" & budget & " --dump-dom " & url)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using p As Process = Process.Start(info)
            p.BeginErrorReadLine()
            Dim dom As String = p.StandardOutput.ReadToEnd()
            If Not p.WaitForExit(90000) Then p.Kill()
            Try
                Directory.Delete(profile, True)
            Catch
            End Try
            Return dom
        End Using
    End Function
End Module

Imports System.Diagnostics
Imports System.Threading

''' <summary>
''' Starts the loopback peers once for the mail tests: aiosmtpd (10025 plain/STARTTLS, 10465
''' implicit TLS, 10026 PIPELINING) and dovecot (POP3 10110/10995, IMAP 10143/10993) with users
''' alice, bob and carol (password "secret") and a self-signed "localhost" certificate that this
''' process trusts.
''' </summary>
Public Class MailPeers
    Implements IDisposable

    ''' <summary>
    ''' Unique per fixture instance; it holds the certificate, dovecot's config, maildirs and run
    ''' state, and the SMTP output, and Dispose removes all of it.
    ''' </summary>
    Public ReadOnly Dir As String
    ''' <summary>
    ''' smtpd.py writes each received message here as a numbered JSON file, and Received reads those
    ''' files.
    ''' </summary>
    Public ReadOnly SmtpOut As String
    Private smtpd_ As Process

    Public Sub New()
        ' The "N" GUID format gives 32 hex digits without dashes, so parallel runs never share a
        ' directory.
        Dir = Path.Combine(Path.GetTempPath(), "mailpeers-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        SmtpOut = Path.Combine(Dir, "smtp")
        Directory.CreateDirectory(SmtpOut)
        Dim cert As String = Path.Combine(Dir, "cert.pem"), key As String = Path.Combine(Dir, "key.pem")
        ' -nodes leaves the key unencrypted, so dovecot and the Python script can load it without
        ' a passphrase; the subjectAltName lets TLS clients accept the certificate when connecting
        ' to "localhost".
        Run("openssl", "req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN=localhost -addext subjectAltName=DNS:localhost -keyout " & key & " -out " & cert)
        Dim monoDir As String = Path.Combine(Dir, "mono")
        ' cert-sync adds the certificate to Mono's per-user store under XDG_CONFIG_HOME; setting
        ' the same variable for this process afterwards makes it read that store and trust the
        ' certificate.
        Dim psi As New ProcessStartInfo("cert-sync", "--quiet --user " & cert)
        psi.EnvironmentVariables("XDG_CONFIG_HOME") = monoDir
        Run(psi)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", monoDir)

        ' dovecot
        Dim root As Boolean = Run("id", "-u").Trim() = "0"
        ' As root, dovecot's internal and login users become nobody/nogroup; otherwise the current
        ' user and group are used.
        Dim user As String = If(root, "nobody", Run("id", "-un").Trim())
        Dim group As String = If(root, "nogroup", Run("id", "-gn").Trim())
        ' The {PLAIN} scheme stores each password as plain text, and the trailing colons leave the
        ' remaining passwd-file fields empty.
        File.WriteAllText(Path.Combine(Dir, "users"), "alice:{PLAIN}secret::::::" & vbLf & "bob:{PLAIN}secret::::::" & vbLf & "carol:{PLAIN}secret::::::" & vbLf & "dave:{PLAIN}secret::::::" & vbLf)
        ' Every user gets new, cur and tmp, the three subdirectories a maildir needs.
        For Each u As String In New String() {"alice", "bob", "carol", "dave"}
            For Each s As String In New String() {"new", "cur", "tmp"}
                Directory.CreateDirectory(Path.Combine(Dir, "mail", u, s))
            Next
        Next
        ' The lines go through String.Format with {0} as the directory, {1} as the user and {2} as
        ' the group, so literal config braces are doubled. Empty chroot settings let the login
        ' services run inside the temp directory, and auth_failure_delay 0 makes a wrong password
        ' fail without a wait.
        Dim conf As String = String.Join(vbLf, New String() {
            "protocols = imap pop3", "listen = 127.0.0.1", "base_dir = {0}/run", "state_dir = {0}/run/state",
            "log_path = {0}/dovecot.log", "default_internal_user = {1}", "default_internal_group = {2}",
            "default_login_user = {1}", "first_valid_uid = 0", "ssl = yes", "ssl_cert = <{0}/cert.pem",
            "ssl_key = <{0}/key.pem", "disable_plaintext_auth = no", "auth_mechanisms = plain login cram-md5 apop", "auth_failure_delay = 0",
            "mail_location = maildir:{0}/mail/%u", "passdb {{", "  driver = passwd-file", "  args = scheme=PLAIN {0}/users", "}}",
            "userdb {{", "  driver = static", "  args = uid={1} gid={2} home={0}/mail/%u", "}}",
            "service anvil {{", "  chroot =", "}}",
            "service imap-login {{", "  chroot =", "  inet_listener imap {{", "    port = 10143", "  }}",
            "  inet_listener imaps {{", "    port = 10993", "    ssl = yes", "  }}", "}}",
            "service pop3-login {{", "  chroot =", "  inet_listener pop3 {{", "    port = 10110", "  }}",
            "  inet_listener pop3s {{", "    port = 10995", "    ssl = yes", "  }}", "}}", ""})
        File.WriteAllText(Path.Combine(Dir, "dovecot.conf"), String.Format(conf, Dir, user, group))
        If root Then
            ' The directory is opened up and given to nobody so dovecot can reach it after
            ' dropping privileges; setpriv starts dovecot as that user with HOME set to the
            ' directory.
            Run("chmod", "755 " & Dir)
            Run("chown", "-R nobody:nogroup " & Dir)
            Run("setpriv", "--reuid=nobody --regid=nogroup --clear-groups env HOME=" & Dir & " dovecot -c " & Dir & "/dovecot.conf")
        Else
            Run("dovecot", "-c " & Dir & "/dovecot.conf")
        End If

        ' aiosmtpd
        Dim script As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Mail", "smtpd.py")
        Dim p As New ProcessStartInfo("/usr/bin/python3", String.Join(" ", script, cert, key, SmtpOut))
        p.UseShellExecute = False
        ' Standard input is redirected so Dispose can close it to stop the script; standard output
        ' is redirected so the "ready" line can be read.
        p.RedirectStandardInput = True
        p.RedirectStandardOutput = True
        smtpd_ = Process.Start(p)
        ' Blocks until the script prints its first line, and fails unless that line is exactly
        ' "ready".
        If smtpd_.StandardOutput.ReadLine() <> "ready" Then Throw New Exception("aiosmtpd did not start")
        ' Waits for dovecot's POP3, IMAP and POP3S listeners before any test runs.
        For Each port As Integer In New Integer() {10110, 10143, 10995}
            WaitForPort(port)
        Next
    End Sub

    ''' <summary>Puts a message into a user's maildir (new/).</summary>
    Public Sub Seed(ByVal user As String, ByVal text As String)
        ' The ticks plus a GUID make the file name unique; a file placed in new/ is picked up by
        ' dovecot as a new message.
        Dim name As String = Path.Combine(Dir, "mail", user, "new", DateTime.UtcNow.Ticks.ToString() & "." & Guid.NewGuid().ToString("N") & ".test")
        ' Lines are stored with bare LF endings.
        File.WriteAllText(name, text.Replace(vbCrLf, vbLf))
        File.SetLastWriteTimeUtc(name, DateTime.UtcNow)
    End Sub

    ''' <summary>The n-th message aiosmtpd received (raw JSON: from, options, to, tls, content).</summary>
    Public Function Received(ByVal count As Integer) As String()
        ' Polls up to 100 times with 50 ms pauses (about 5 seconds) until at least count files
        ' exist, then returns all files present, which may be fewer than count.
        Dim files As String() = {}
        For i As Integer = 1 To 100
            files = Directory.GetFiles(SmtpOut, "*.json")
            If files.Length >= count Then Exit For
            Thread.Sleep(50)
        Next
        ' Sorts numerically, so "10.json" follows "9.json"; every file name must parse as an
        ' integer, or Integer.Parse throws.
        Array.Sort(files, Function(a, b) Integer.Parse(Path.GetFileNameWithoutExtension(a)).CompareTo(Integer.Parse(Path.GetFileNameWithoutExtension(b))))
        Return Array.ConvertAll(files, Function(f) File.ReadAllText(f))
    End Function

    ''' <summary>
    ''' Each step has its own Try, so a failure in one does not stop the others; dovecot is stopped
    ''' through the PID stored in its master.pid file.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Run("kill", File.ReadAllText(Path.Combine(Dir, "run", "master.pid")).Trim())
        Catch
        End Try
        Try
            ' Closing standard input tells the script to stop; if it has not exited within 5
            ' seconds it is killed.
            smtpd_.StandardInput.Close()
            If Not smtpd_.WaitForExit(5000) Then smtpd_.Kill()
        Catch
        End Try
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' Links the collection name to MailPeers: xUnit creates one instance for all classes in the
''' collection and disposes it after they finish.
''' </summary>
<CollectionDefinition("Mail peers")>
Public Class MailPeersCollection
    Implements ICollectionFixture(Of MailPeers)
End Class

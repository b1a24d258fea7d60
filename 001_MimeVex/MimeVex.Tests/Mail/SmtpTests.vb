Imports System.Text
Imports MimeVex.Mail.Smtp
Imports Build = MimeVex.Mail.Message.Build

''' <summary>
''' The shared "Mail peers" collection stops these sends from interleaving with other tests that
''' read the same received-mail log.
''' </summary>
<Collection("Mail peers")>
Public Class SmtpTests
    Private ReadOnly peers_ As MailPeers

    Public Sub New(ByVal peers As MailPeers)
        peers_ = peers
    End Sub

    Private Function Message(ByVal subject As String) As Build.EmailMessage
        ' The first address is the recipient and the second is the sender; the JSON at 146 lists
        ' one@ and two@ as recipients. The body contains a line holding a single ".", which is
        ' checked at 149.
        Dim m As New Build.EmailMessage("one@example.test", "alice@example.test", subject, "Hello" & vbCrLf & "." & vbCrLf & "end", Build.BodyPartFormat.Plain)
        m.Recipients.Add("two@example.test")
        m.Flags = Build.OptionFlags.NoAuthInFrom
        Return m
    End Function

    ' Sends and returns the JSON aiosmtpd wrote for it.
    Private Function Send(ByVal s As SMTP, ByVal m As Build.EmailMessage, ByVal ssl As Object) As String
        ' Received returns the JSON records the peer has written so far. The record for this send
        ' is the one at index before, and it is fetched by asking for before + 1 entries.
        Dim before As Integer = peers_.Received(0).Length
        ' A Nothing ssl means a plain connection. Otherwise the SSL object is passed to the
        ' matching Send overload.
        If ssl Is Nothing Then s.Send(m) Else s.Send(m, ssl)
        Dim all As String() = peers_.Received(before + 1)
        Return all(before)
    End Function

    Private Shared Function Client(ByVal port As Integer, ByVal mode As SMTPAuthMode, ByVal password As String) As SMTP
        Dim s As New SMTP
        ' Each client holds one server entry with the port, auth mode, user "alice" and the given
        ' password. Tests pass Nothing as the password when the mode is None.
        s.SMTPServers.Add("localhost", port, 10000, mode, "alice", password)
        Return s
    End Function

    <Fact>
    Public Sub SendsPlainToEveryRecipient()
        Dim got As String = Send(Client(10025, SMTPAuthMode.None, Nothing), Message("plain"), Nothing)
        ' The peer records every envelope recipient: the one from the constructor plus the one
        ' added in Message.
        Assert.Contains("""to"": [""one@example.test"", ""two@example.test""]", got)
        Assert.Contains("Subject: plain", got)
        ' The lone "." line of the body arrives, quoted-printable, without ending DATA early.
        Assert.Contains("=2E\r\nend", got)
        ' This message went over a plain connection, so the peer records no TLS.
        Assert.Contains("""tls"": false", got)
    End Sub

    <Fact>
    Public Sub SendsOverStartTlsWithAuthLogin()
        ' Port 10025 also serves the plain test. TLS must therefore be negotiated inside the
        ' session, here with SMTP_SSL(True), and AuthLogin runs after it.
        Dim got As String = Send(Client(10025, SMTPAuthMode.AuthLogin, "secret"), Message("starttls"), New MimeVex.Mail.SSL.SMTP_SSL(True))
        Assert.Contains("""tls"": true", got)
        Assert.Contains("Subject: starttls", got)
    End Sub

    <Fact>
    Public Sub SendsOverImplicitTlsWithCramMD5()
        ' Port 10465 is a different listener, reached with SMTP_SSL(False), where TLS starts at
        ' connect. CramMD5 then authenticates over it.
        Dim got As String = Send(Client(10465, SMTPAuthMode.CramMD5, "secret"), Message("implicit"), New MimeVex.Mail.SSL.SMTP_SSL(False))
        Assert.Contains("""tls"": true", got)
        Assert.Contains("Subject: implicit", got)
        ' The certificate names localhost, so the check refuses the same server under its address.
        Dim s As New SMTP
        s.SMTPServers.Add("127.0.0.1", 10465)
        ' ThrowsAny is used because only the refusal matters here, not which exception type
        ' carries it.
        Assert.ThrowsAny(Of Exception)(Sub() s.Send(Message("refused"), New MimeVex.Mail.SSL.SMTP_SSL(False)))
    End Sub

    <Fact>
    Public Sub PipelinesCommandsWhenOffered()
        Dim s As SMTP = Client(10026, SMTPAuthMode.None, Nothing)
        ' Pipelining is switched on for the client, and the peer on 10026 offers it.
        s.Options.Pipelining = True
        Dim m As Build.EmailMessage = Message("pipelined")
        m.Recipients.Add("three@example.test")
        Dim got As String = Send(s, m, Nothing)
        Assert.Contains("""to"": [""one@example.test"", ""two@example.test"", ""three@example.test""]", got)
        ' A refused recipient among pipelined ones stops the message.
        m.Recipients.Add("nobody@example.test")
        ' m is reused, so it now carries three good recipients plus one the peer refuses. The
        ' exception message carries the 550 reply code.
        Dim e As Exception = Assert.ThrowsAny(Of Exception)(Sub() s.Send(m))
        Assert.Contains("550", e.Message)
    End Sub

    <Fact>
    Public Sub RelaysAFileAsItIs()
        Dim file As String = Path.Combine(peers_.Dir, "relay.eml")
        ' The file has a ".hidden" line and a line holding only ".". Relay must dot-stuff both on
        ' the wire so the peer stores them unchanged, as checked at 193.
        IO.File.WriteAllText(file, "Subject: relayed" & vbCrLf & vbCrLf & "line" & vbCrLf & ".hidden" & vbCrLf & "." & vbCrLf & "last" & vbCrLf)
        Dim before As Integer = peers_.Received(0).Length
        ' Relay takes the sender and a comma-separated recipient list and sends the file content
        ' without rebuilding it.
        Client(10025, SMTPAuthMode.None, Nothing).Relay(file, "alice@example.test", "one@example.test, two@example.test")
        Dim got As String = peers_.Received(before + 1)(before)
        Assert.Contains("""to"": [""one@example.test"", ""two@example.test""]", got)
        Assert.Contains("line\r\n.hidden\r\n.\r\nlast", got)
    End Sub

    <Fact>
    Public Sub RefusalsBecomeExceptionsWithTheReply()
        ' A wrong password makes the peer refuse authentication, and the 535 reply text reaches
        ' the exception message.
        Dim e As Exception = Assert.ThrowsAny(Of Exception)(Sub() Client(10025, SMTPAuthMode.AuthLogin, "wrong").Send(Message("x")))
        Assert.Contains("535", e.Message)
        Dim m As Build.EmailMessage = Message("x")
        m.Recipients.Add("nobody@example.test")
        ' One refused recipient fails the whole send, with the 550 reply in the message.
        e = Assert.ThrowsAny(Of Exception)(Sub() Client(10025, SMTPAuthMode.None, Nothing).Send(m))
        Assert.Contains("550", e.Message)
        ' The next server is tried when one cannot be reached.
        Dim s As New SMTP
        ' Nothing listens on 10999, so the send can only succeed through the second entry.
        s.SMTPServers.Add("localhost", 10999)
        s.SMTPServers.Add("localhost", 10025)
        Dim before As Integer = peers_.Received(0).Length
        s.Send(Message("second server"))
        Assert.Contains("Subject: second server", peers_.Received(before + 1)(before))
    End Sub

    <Fact>
    Public Sub CancelStopsASendFromAnotherThread()
        ' A server that accepts the connection and never greets.
        Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 10027)
        ' The listener completes TCP connects without ever writing a greeting, so Send blocks
        ' while it waits for the first reply.
        silent.Start()
        Try
            Dim s As New SMTP
            s.SMTPServers.Add("localhost", 10027)
            ' After half a second a second thread calls Cancel on the same client. The blocked
            ' Send must then end with CancelException instead of waiting on.
            Dim canceller As New Threading.Thread(Sub()
                                                      Threading.Thread.Sleep(500)
                                                      s.Cancel()
                                                  End Sub)
            canceller.Start()
            Assert.Throws(Of CancelException)(Sub() s.Send(Message("cancelled")))
        Finally
            ' The listener is stopped in Finally, which frees port 10027 even when the assertion
            ' fails.
            silent.Stop()
        End Try
    End Sub
End Class

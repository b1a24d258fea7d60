Imports System.Text
Imports MimeVex.Mail.Pop3

''' <summary>
''' The collection attribute keeps these tests from running in parallel with the other "Mail peers"
''' tests. Each test can then count exactly the messages it seeded in its own mailbox.
''' </summary>
<Collection("Mail peers")>
Public Class Pop3Tests
    ''' <summary>
    ''' The running mail peers. Seed appends a raw message to a user's mailbox on the POP3 peer.
    ''' </summary>
    Private ReadOnly peers_ As MailPeers

    Public Sub New(ByVal peers As MailPeers)
        peers_ = peers
    End Sub

    Private Shared Function Raw(ByVal subject As String) As String
        ' The ".dotted" line starts with a dot, so it has to be dot-stuffed on the wire and
        ' unstuffed by the client. The check at 40 relies on that line.
        Return "From: x@example.test" & vbCrLf & "Subject: " & subject & vbCrLf & vbCrLf & "body of " & subject & vbCrLf & ".dotted" & vbCrLf
    End Function

    <Fact>
    Public Sub ListsDownloadsAndDeletes()
        ' This test expects alice's mailbox to hold only these two messages. It deletes both
        ' before leaving, so the mailbox ends empty again.
        peers_.Seed("alice", Raw("first"))
        peers_.Seed("alice", Raw("second"))
        Dim p As New POP3
        Dim log As New StringBuilder
        ' Every protocol line the client sees is appended to the log, which is checked at 53 for a
        ' "+OK" reply.
        AddHandler p.ProtocolLog, Sub(s) log.Append(s)
        p.Connect("localhost", 10110)
        p.Login("alice", "secret")
        Dim size As Integer
        ' The count is returned and the total octet size comes back through the ByRef argument.
        ' That total must equal the sum of the per-message sizes, as asserted at 33.
        Assert.Equal(2, p.GetMessageCount(size))
        Dim ids As MessageIDCollection = p.GetMessageIDCollection()
        Assert.Equal(2, ids.Count)
        ' The collection is zero-based but POP3 ordinals start at 1. So ids(1) is message 2, and
        ' GetMessageID(1) must match ids(0).
        Assert.Equal(2, ids.GetOrdinalPositionFromUID(ids(1).UniqueID))
        Assert.Equal(p.GetMessageID(1), ids(0).UniqueID)
        Dim sizes As MessageSizeCollection = p.GetMessageSizeCollection()
        Assert.Equal(size, sizes(0).Size + sizes(1).Size)
        Assert.Equal(sizes(1).Size, p.GetMessageSize(2))

        Dim ms As New MemoryStream
        p.DownloadMessage(1, ms)
        Dim text As String = Encoding.ASCII.GetString(ms.ToArray())
        ' The stream length equals the size the server listed. This shows that the stuffed dot and
        ' the terminating "." line are not written to the stream.
        Assert.Equal(sizes(0).Size, CInt(ms.Length))
        Assert.Contains(vbCrLf & ".dotted" & vbCrLf, text)
        Dim head As New MemoryStream
        ' Asking for 0 body lines gives only the header block, so "Subject" is present and the
        ' body text is not.
        p.DownloadHeader(2, head, 0)
        Assert.Contains("Subject: second", Encoding.ASCII.GetString(head.ToArray()))
        Assert.DoesNotContain("body of", Encoding.ASCII.GetString(head.ToArray()))

        p.DeleteMessage(1)
        ' Reset undoes the pending delete of message 1, which is why message 1 can be deleted
        ' again at 50. The peer answers LAST with an error reply, and the client raises that as
        ' POP3ProtocolException.
        p.Reset()
        p.Noop()
        Assert.Throws(Of POP3ProtocolException)(Sub() p.Last())
        p.DeleteMessage(1)
        p.DeleteMessage(2)
        ' POP3 commits deletions only when the session ends normally, so the new session at 55
        ' finds an empty mailbox.
        p.Disconnect()
        Assert.Contains("+OK", log.ToString())

        p.Connect("localhost", 10110)
        p.Login("alice", "secret", AuthMode.APOP)
        Assert.Equal(0, p.GetMessageCount())
        p.Disconnect()
    End Sub

    <Fact>
    Public Sub LogsInWithEachModeAndRefusesABadPassword()
        ' Each mode gets a fresh client and connection, and a Noop confirms the session works
        ' after login.
        For Each mode As AuthMode In New AuthMode() {AuthMode.Degrade, AuthMode.APOP, AuthMode.AuthLogin, AuthMode.CramMD5}
            Dim p As New POP3
            p.Connect("localhost", 10110)
            p.Login("carol", "secret", mode)
            p.Noop()
            p.Disconnect()
        Next
        Dim q As New POP3
        Assert.Throws(Of POP3AuthenticationException)(Sub()
                                                          q.Connect("localhost", 10110)
                                                          q.Login("carol", "wrong")
                                                      End Sub)
        q.Disconnect()
    End Sub

    <Fact>
    Public Sub ConnectsOverTlsWithACheckedCertificate()
        Dim p As New POP3
        peers_.Seed("dave", Raw("secure"))
        ' The peer on 10995 speaks TLS from the first byte, and POP3_SSL checks the server
        ' certificate against the host name given.
        p.Connect("localhost", 10995, New MimeVex.Mail.SSL.POP3_SSL())
        p.Login("dave", "secret")
        Dim ms As New MemoryStream
        ' The message count doubles as the ordinal of the last message, which the test expects to
        ' be the one seeded just above.
        p.DownloadMessage(p.GetMessageCount(), ms)
        Assert.Contains("body of secure", Encoding.ASCII.GetString(ms.ToArray()))
        p.Disconnect()
        ' The certificate is for localhost: another name fails the check.
        Dim q As New POP3
        Assert.Throws(Of POP3ConnectionException)(Sub() q.Connect("127.0.0.1", 10995, New MimeVex.Mail.SSL.POP3_SSL()))
    End Sub

    <Fact>
    Public Sub QuickPop3DownloadsAllAndDeletes()
        peers_.Seed("bob", Raw("q1"))
        peers_.Seed("bob", "From: y@example.test" & vbCrLf & "Subject: q2" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "two" & vbCrLf)
        ' Retrieve logs in and downloads every message. With these arguments it leaves bob's
        ' mailbox empty, which the fresh session at 105 confirms.
        Dim got As POP3Messages = New QuickPop3("localhost", 10110, "bob", "secret", AuthMode.Degrade, True).Retrieve()
        Assert.Equal(2, got.Count)
        Dim subjects As New List(Of String) From {got(0).Subject, got(1).Subject}
        ' The order of the retrieved messages is not asserted, so the subjects are sorted before
        ' comparing.
        subjects.Sort()
        Assert.Equal(New String() {"q1", "q2"}, subjects.ToArray())
        Dim p As New POP3
        p.Connect("localhost", 10110)
        p.Login("bob", "secret")
        Assert.Equal(0, p.GetMessageCount())
        p.Disconnect()
    End Sub
End Class

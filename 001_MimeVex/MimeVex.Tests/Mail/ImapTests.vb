Imports System.Text
Imports MimeVex.Mail.Imap

''' <summary>
''' The collection attribute puts this class into the shared "Mail peers" collection, so xUnit
''' builds one MailPeers for every class in it, passes that instance to this constructor, and does
''' not run these tests in parallel with the other tests in the collection.
''' </summary>
<Collection("Mail peers")>
Public Class ImapTests
    Private ReadOnly peers_ As MailPeers

    Public Sub New(ByVal peers As MailPeers)
        peers_ = peers
    End Sub

    ''' <summary>
    ''' The test compares the downloaded message with this constant byte for byte, so it uses CRLF
    ''' line ends throughout and ends with a CRLF after the closing boundary; its two parts are a
    ''' plain-text part and a base64 attachment.
    ''' </summary>
    Private Const Multipart As String =
        "From: ""Ann Example"" <ann@example.test>" & vbCrLf &
        "To: carol@example.test, Bob <bob@example.test>" & vbCrLf &
        "Subject: =?utf-8?B?SGk=?= there" & vbCrLf &
        "Date: Mon, 14 Dec 2026 10:00:00 +0000" & vbCrLf &
        "X-Priority: 1" & vbCrLf &
        "MIME-Version: 1.0" & vbCrLf &
        "Content-Type: multipart/mixed; boundary=""BB""" & vbCrLf & vbCrLf &
        "--BB" & vbCrLf & "Content-Type: text/plain; charset=us-ascii" & vbCrLf & vbCrLf & "hello" & vbCrLf &
        "--BB" & vbCrLf & "Content-Type: application/octet-stream; name=""a.bin""" & vbCrLf &
        "Content-Transfer-Encoding: base64" & vbCrLf & "Content-Disposition: attachment; filename=""a.bin""" & vbCrLf & vbCrLf &
        "AQID" & vbCrLf & "--BB--" & vbCrLf

    ''' <summary>
    ''' Opens a plain connection to dovecot's IMAP listener on port 10143, which MailPeers
    ''' configures; callers still have to log in before any mailbox command.
    ''' </summary>
    Private Shared Function Connect() As IMAP
        Dim c As New IMAP
        c.Connect("localhost", 10143)
        Return c
    End Function

    <Fact>
    Public Sub ManagesMailboxesAndMessages()
        ' The count of 2 after two appends assumes this is the only test that adds to INBOX; the
        ' other tests either create their own mailbox or only select INBOX.
        Dim c As IMAP = Connect()
        c.Login("carol", "secret")
        ' A non-ASCII mailbox name checks that the name goes to the server and comes back from
        ' GetMailboxes unchanged.
        c.CreateMailbox("Archiv Grüße")
        c.CreateMailbox("Old")
        c.RenameMailbox("Old", "Older")
        Dim names As New List(Of String)
        Dim boxes As MailboxCollection = c.GetMailboxes()
        For i As Integer = 0 To boxes.Count - 1
            names.Add(boxes(i).Name)
        Next
        Assert.Contains("INBOX", names)
        Assert.Contains("Archiv Grüße", names)
        Assert.Contains("Older", names)
        Assert.DoesNotContain("Old", names)
        ' The renamed box is removed after the listing, so it exists only long enough for the
        ' asserts above.
        c.DeleteMailbox("Older")

        c.Append("INBOX", FlagValues.Seen Or FlagValues.Flagged, New MemoryStream(Encoding.ASCII.GetBytes(Multipart)))
        c.Append("INBOX", FlagValues.None, New MemoryStream(Encoding.ASCII.GetBytes("Subject: second" & vbCrLf & vbCrLf & "two" & vbCrLf)))
        c.SelectMailbox("INBOX")
        ' MessagesCount belongs to the selected mailbox, so it is only meaningful after
        ' SelectMailbox.
        Assert.Equal(2, c.MessagesCount)

        Dim envs As EnvelopeCollection = c.GetEnvelopes()
        Assert.Equal(2, envs.Count)
        ' Envelopes come back in sequence order, so index 0 is the first appended message, whose
        ' MessageNumber is 1.
        Dim e As Envelope = envs(0)
        Assert.Equal("Hi there", e.Subject)
        Assert.Equal("Ann Example", e.From(0).Name)
        Assert.Equal("ann@example.test", e.From(0).Address)
        Assert.Equal(2, e.To.Count)
        Assert.Equal("bob@example.test", e.To(1).Address)
        Assert.Equal(FlagValues.Seen Or FlagValues.Flagged, e.Flags And (FlagValues.Seen Or FlagValues.Flagged))
        Assert.Equal("1", e.Priority)
        Assert.Equal(1, e.MessageNumber)
        Assert.True(e.Size > 0)
        ' The internal date is set by the server when the message is appended, not taken from the
        ' Date header, so only the current year is checked.
        Assert.Equal(DateTime.Now.Year, e.InternalDate.Date.Year)

        ' "1" with OrdinalPosition is the message sequence number, not a UID.
        Dim s As BodyStructurePart = c.GetBodyStructure("1", MessageID.OrdinalPosition)
        Assert.Equal("mixed", s.ContentSubType.ToLower())
        Assert.Equal("BB", s.Boundary)
        Assert.Equal(2, s.Nodes.Count)
        ' PartID holds the IMAP section number of each child part, counted from 1 in header order.
        Assert.Equal("1", s.Nodes(0).PartID)
        Assert.Equal("plain", s.Nodes(0).ContentSubType.ToLower())
        Assert.Equal("2", s.Nodes(1).PartID)
        Assert.Equal("base64", s.Nodes(1).ContentTransEncoding.ToLower())

        Dim ms As New MemoryStream
        c.DownloadMessage("1", MessageID.OrdinalPosition, ms)
        Assert.Equal(Multipart, Encoding.ASCII.GetString(ms.ToArray()))
        Dim part As New MemoryStream
        ' Section "2" selects the attachment; per the asserts below, the result holds its MIME
        ' headers and then its still-encoded body.
        c.DownloadMessagePart("1", MessageID.OrdinalPosition, "2", part)
        ' The part's MIME headers come first, then its body.
        Dim partText As String = Encoding.ASCII.GetString(part.ToArray())
        Assert.StartsWith("Content-Type: application/octet-stream", partText)
        Assert.EndsWith(vbCrLf & vbCrLf & "AQID", partText.TrimEnd())

        ' Search returns the matching sequence numbers as text, so Trim strips whitespace around
        ' the number.
        Assert.Equal("2", c.Search("SUBJECT second").Trim())
        ' Sorting by subject puts "Hi there" (message 1) before "second" (message 2) because H
        ' precedes S; REVERSE flips this, giving "2 1".
        Assert.Equal("2 1", c.Sort("REVERSE SUBJECT", "ALL").Trim())
        ' Both messages are copied before message 2 is deleted, so the archive keeps two while
        ' INBOX ends with one.
        c.CopyMessages("1:2", MessageID.OrdinalPosition, "Archiv Grüße")
        ' The Deleted flag only marks the message; it is removed by the Expunge that follows.
        c.SetMessageFlags("2", MessageID.OrdinalPosition, FlagValues.Deleted)
        c.Expunge()
        ' Selecting INBOX again refreshes MessagesCount after the expunge.
        c.SelectMailbox("INBOX")
        Assert.Equal(1, c.MessagesCount)
        ' Examine opens the archive read-only, which is enough to read its count.
        c.ExamineMailbox("Archiv Grüße")
        Assert.Equal(2, c.MessagesCount)
        c.Logout()
    End Sub

    <Fact>
    Public Sub KeepsEveryParameterOfAPart()
        ' The test expects Content-Type parameters followed by Content-Disposition parameters,
        ' each in header order; names and values are lowercased before the comparison.
        Dim s As BodyStructurePart = StructureOfOnlyMessage("Params",
            "Subject: p" & vbCrLf & "Content-Type: text/plain; charset=utf-8; format=flowed" & vbCrLf &
            "Content-Disposition: attachment; filename=""a.txt""; size=5" & vbCrLf & vbCrLf & "hello" & vbCrLf)
        Dim pairs As New List(Of String)
        For Each p As ValuePair In s.ContentTypeValuePairs
            pairs.Add(p.Name.ToLower() & "=" & p.Value.ToLower())
        Next
        For Each p As ValuePair In s.ContentDispValuePairs
            pairs.Add(p.Name.ToLower() & "=" & p.Value.ToLower())
        Next
        Assert.Equal(New String() {"charset=utf-8", "format=flowed", "filename=a.txt", "size=5"}, pairs.ToArray())
    End Sub

    <Fact>
    Public Sub FindsTheBoundaryAfterOtherParameters()
        ' The boundary is the second parameter here, so it must be found by its name, not by its
        ' position.
        Assert.Equal("RR", StructureOfOnlyMessage("Related",
            "Subject: r" & vbCrLf & "Content-Type: multipart/related; type=""text/html""; boundary=""RR""" & vbCrLf & vbCrLf &
            "--RR" & vbCrLf & "Content-Type: text/html" & vbCrLf & vbCrLf & "<p>hi</p>" & vbCrLf & "--RR--" & vbCrLf).Boundary)
    End Sub

    ' Appends the message to a new mailbox and reads back its body structure.
    Private Shared Function StructureOfOnlyMessage(ByVal box As String, ByVal message As String) As BodyStructurePart
        ' A fresh mailbox holds only the appended message, so sequence number 1 is that message;
        ' each caller passes its own mailbox name.
        Dim c As IMAP = Connect()
        c.Login("carol", "secret")
        c.CreateMailbox(box)
        c.Append(box, FlagValues.None, New MemoryStream(Encoding.ASCII.GetBytes(message)))
        c.SelectMailbox(box)
        Dim s As BodyStructurePart = c.GetBodyStructure("1", MessageID.OrdinalPosition)
        c.Logout()
        Return s
    End Function

    <Fact>
    Public Sub WorksOverACallerWrittenTlsTransport()
        Dim c As New IMAP
        ' Port 10993 is dovecot's implicit-TLS listener; the transport passed as the third
        ' argument performs the TLS handshake and reads the greeting inside its own connect.
        c.Connect("localhost", 10993, New ImapsTransport())
        c.Login("carol", "secret")
        c.SelectMailbox("INBOX")
        c.Logout()
    End Sub

    <Fact>
    Public Sub LogsInWithEachModeAndReportsRefusals()
        ' Every mode opens its own connection, because Logout ends the session.
        For Each mode As IMAP4AuthMode In New IMAP4AuthMode() {IMAP4AuthMode.Plain, IMAP4AuthMode.AuthLogin, IMAP4AuthMode.CramMD5}
            Dim c As IMAP = Connect()
            c.Login("carol", "secret", mode)
            c.NOOP()
            c.Logout()
        Next
        Dim bad As IMAP = Connect()
        ' A wrong password is answered with a tagged NO, raised as IMAP4NoException; the
        ' connection stays open, so the same client logs in successfully next.
        Dim e As Exception = Assert.Throws(Of IMAP4NoException)(Sub() bad.Login("carol", "wrong"))
        Assert.Contains("NO", e.Message)
        bad.Login("carol", "secret")
        e = Assert.Throws(Of IMAP4NoException)(Sub() bad.SelectMailbox("Missing"))
        Assert.Contains("NO", e.Message)
        ' An unknown search key gets a tagged BAD, raised as a different exception type than NO.
        e = Assert.Throws(Of IMAP4BadException)(Sub() bad.Search("NOSUCHKEY 1"))
        Assert.Contains("BAD", e.Message)
        bad.Logout()
    End Sub

    <Fact>
    Public Sub PassesAlertTextOnBeforeTheRefusal()
        ' A server that answers the login with an ALERT response code.
        ServeOnce(10144,
                  Sub(st)
                      ' AutoFlush sends each line at once, and the CRLF newline matches IMAP line
                      ' ends.
                      Dim w As New StreamWriter(st) With {.NewLine = vbCrLf, .AutoFlush = True}
                      w.WriteLine("* OK ready")
                      ' The first token of the client's first command is its tag, and the tagged
                      ' NO must carry that tag to answer the login.
                      Dim tag As String = New StreamReader(st).ReadLine().Split(" "c)(0)
                      w.WriteLine(tag & " NO [ALERT] Mailbox is over quota")
                  End Sub,
                  Sub()
                      Dim c As New IMAP
                      Dim alerts As New List(Of Object)
                      ' Only Alert events are collected; their data argument carries the text
                      ' after the response code.
                      AddHandler c.ServerMessage, Sub(type, n, data, data2)
                                                      If type = EventType.Alert Then alerts.Add(data)
                                                  End Sub
                      c.Connect("localhost", 10144)
                      Dim e As Exception = Assert.Throws(Of IMAP4NoException)(Sub() c.Login("carol", "secret"))
                      Assert.Contains("over quota", e.Message)
                      Assert.Equal(New Object() {"Mailbox is over quota"}, alerts.ToArray())
                  End Sub)
    End Sub

    <Fact>
    Public Sub StopsWhenTheConnectionClosesInsideALiteral()
        ' A server that announces a 100-character message, sends 5 characters and hangs up.
        Dim port As Integer = Peers.FreePort()
        ServeOnce(port,
                  Sub(st)
                      Dim w As New StreamWriter(st) With {.NewLine = vbCrLf, .AutoFlush = True}
                      w.WriteLine("* OK ready")
                      ' The command is only read so that the reply follows it; the reply announces
                      ' a 100-byte literal and then sends only five of those bytes.
                      Dim command As String = New StreamReader(st).ReadLine()
                      w.Write("* 1 FETCH (RFC822 {100}" & vbCrLf & "Subje")
                  End Sub,
                  Sub()
                      Dim c As New IMAP
                      c.Connect("localhost", port)
                      ' Running the download on a task keeps a client that waits forever for the
                      ' missing 95 bytes from blocking the test; Wait(10000) returns False on
                      ' timeout without throwing, so Assert.Throws then fails.
                      Dim fetch As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub() c.DownloadMessage("1", MessageID.OrdinalPosition, New MemoryStream()))
                      ' Wait throws the download's error; a download that never ends throws nothing.
                      Dim e As AggregateException = Assert.Throws(Of AggregateException)(Sub() fetch.Wait(10000))
                      ' The failure must be reported as a connection error, not as some other
                      ' exception from parsing the cut-off reply.
                      Assert.IsType(Of IMAP4ConnectionException)(e.InnerException)
                  End Sub)
    End Sub
End Class

Imports System.Net
Imports MimeVex.Web.UI.Ftp
Imports MimeVex.Web.UI.Ftp.Commands

Namespace FtpTests

    ''' <summary>
    ''' Reply and command text, listing lines and the login and data-connection paths that need
    ''' replies no real server gives.
    ''' </summary>
    Public Class FtpParsingTests

        <Fact>
        Public Sub ReplyCodeAndTextAreSplit()
            Dim reply As New FtpCommandReply("226 Transfer complete.")
            Assert.Equal(226, reply.ReplyCode)
            ' Text is the rest of the line after the three digits, so the separating space stays
            ' at its front.
            Assert.Equal(" Transfer complete.", reply.Text)
            ' Each Is…Reply check goes by the first digit of the code, as in RFC 959: 1
            ' preliminary, 2 completion, 3 intermediate, 4 transient negative, 5 permanent
            ' negative.
            Assert.True(reply.IsPositiveCompletionReply())
            Assert.False(reply.IsPositivePreliminaryReply())
            Assert.True(New FtpCommandReply("150 Opening").IsPositivePreliminaryReply())
            Assert.True(New FtpCommandReply("350 Ready").IsPositiveIntermediateReply())
            Assert.True(New FtpCommandReply("425 No data").IsTransientNegativeReply())
            Assert.True(New FtpCommandReply("550 No file").IsPermanentNegativeReply())
            ' A line without a leading numeric code is refused at construction with FtpException.
            Assert.Throws(Of FtpException)(Function() New FtpCommandReply("no code"))
        End Sub

        <Fact>
        Public Sub CommandsFormatAndParseTheirArguments()
            Dim port As New PortCommand("PORT 127,0,0,1,19,137")
            ' The first four numbers are the IPv4 address and the last two are the port's high and
            ' low bytes: 19 * 256 + 137 = 5001.
            Assert.Equal(New IPEndPoint(IPAddress.Loopback, 5001), port.HostPort)
            Assert.Equal("PORT 127,0,0,1,19,137" & vbCrLf, port.ToString())
            ' Five numbers leave the port incomplete, so parsing throws instead of building an
            ' endpoint.
            Assert.Throws(Of FtpException)(Function() New PortCommand("PORT 127,0,0,1,19"))
            ' RETR needs a file name, and the bare verb is refused.
            Assert.Throws(Of FtpException)(Function() New RetrieveCommand("RETR"))

            ' ToString gives the wire form: the verb, any arguments, then CR LF.
            Assert.Equal("NOOP" & vbCrLf, New NoopCommand().ToString())
            Assert.Equal(1234L, New RestartCommand("REST 1234").Marker)
            Assert.Equal("REST 1234" & vbCrLf, New RestartCommand("REST 1234").ToString())
            Assert.Equal("LIST" & vbCrLf, New ListCommand("LIST").ToString())
            ' Everything after the verb is kept as one argument, spaces included, and a LIST
            ' without arguments gets no trailing space.
            Assert.Equal("LIST a b" & vbCrLf, New ListCommand("LIST a b").ToString())

            Dim pass As New PasswordCommand()
            pass.Password = "secret"
            Assert.Equal("PASS secret" & vbCrLf, pass.ToString())
            ' ToTraceString is the form for logs, and the password must not appear in it even
            ' though ToString still sends it.
            Assert.DoesNotContain("secret", pass.ToTraceString())
        End Sub

        <Fact>
        Public Sub UnixListLinesAreParsed()
            Dim items() As DirectoryListItem = DirectoryListParser.ParseDirectoryList(New String() { _
                "total 12", _
                "drwxr-xr-x   2 root     root         4096 Dec 14 14:21 .", _
                "drwxr-xr-x   2 root     root         4096 Dec 14 14:21 ..", _
                "-rw-r--r--   1 root     root            6 Dec 14 14:21 a.txt", _
                "", _
                "drwxr-xr-x   2 owner    group        4096 Mar 04  2019 old dir", _
                "lrwxrwxrwx   1 root     root            4 Jan 01  2020 link -> target", _
                "not a listing line"})
            ' Of eight lines only three items remain, because the total line, the . and ..
            ' entries, the empty line and the unparsable line are all dropped.
            Assert.Equal(3, items.Length)

            Dim file As UnixDirectoryListItem = CType(items(0), UnixDirectoryListItem)
            Assert.Equal("a.txt", file.Name)
            Assert.Equal(DirectoryListItemType.File, file.ItemType)
            Assert.Equal(6L, file.Size)
            ' Date and Time keep the listing's own tokens, and DateTime is built from them.
            Assert.Equal("Dec 14", file.Date)
            Assert.Equal("14:21", file.Time)
            Assert.Equal("-rw-r--r--", file.Permissions)
            ' A Unix line that shows a clock time carries no year, so only month, day and time are
            ' compared, and the year is read from the parsed value itself.
            Assert.Equal(New Date(file.DateTime.Year, 12, 14, 14, 21, 0), file.DateTime)
            ' The year chosen must keep the entry at or before now, so a run before Dec 14 14:21
            ' of a year has to get the previous year.
            Assert.True(file.DateTime <= Date.Now)

            ' Names keep their inner spaces, because the name is everything after the time or year
            ' column.
            Assert.Equal("old dir", items(1).Name)
            Assert.Equal(DirectoryListItemType.Directory, items(1).ItemType)
            Assert.Equal("owner", CType(items(1), UnixDirectoryListItem).Owner)
            ' With a year column instead of a time, the date is that day at midnight.
            Assert.Equal(New Date(2019, 3, 4), items(1).DateTime)

            Assert.Equal(DirectoryListItemType.SoftLink, items(2).ItemType)
            Assert.Equal("link", items(2).Name)
            ' A soft link's "name -> target" is split into Name and SoftLink.
            Assert.Equal("target", items(2).SoftLink)
        End Sub

        <Fact>
        Public Sub MsdosListLinesAreParsed()
            Dim items() As DirectoryListItem = DirectoryListParser.ParseDirectoryList(New String() { _
                "07-18-04  09:15PM       <DIR>          my folder", _
                "12-01-98  12:05AM                 1234 file.txt"})
            Assert.Equal(2, items.Length)
            Assert.Equal(DirectoryListItemType.Directory, items(0).ItemType)
            Assert.Equal("my folder", items(0).Name)
            ' Two-digit years map 04 to 2004 and 98 below to 1998, and 09:15PM becomes hour 21.
            Assert.Equal(New Date(2004, 7, 18, 21, 15, 0), items(0).DateTime)
            Assert.Equal(DirectoryListItemType.File, items(1).ItemType)
            Assert.Equal(1234L, items(1).Size)
            ' 12:05AM is five minutes after midnight, which is hour 0.
            Assert.Equal(New Date(1998, 12, 1, 0, 5, 0), items(1).DateTime)
        End Sub

        <Fact>
        Public Sub OneItemIsTheFirstEntryOfTheListing()
            ' The text is split at CR LF and the total line is skipped, so only the first entry, b
            ' c.txt, comes back and the d.txt line is ignored.
            Dim item As DirectoryListItem = DirectoryListParser.ParseDirectoryListItem( _
                "total 8" & vbCrLf & "-rw-r--r--   1 root root 6 Dec 14 14:21 b c.txt" & vbCrLf & "-rw-r--r--   1 root root 7 Dec 14 14:21 d.txt" & vbCrLf)
            Assert.Equal("b c.txt", item.Name)
            ' Text with no parsable entry yields Nothing rather than an exception.
            Assert.Null(DirectoryListParser.ParseDirectoryListItem("garbage" & vbCrLf))
        End Sub

        <Fact>
        Public Sub PreliminaryGreetingIsFollowedAndAccountIsSentAfter332()
            ' The greeting goes out in one WriteLine, so 120 and 220 arrive together, and the
            ' client must read past the 1xx reply to the 220 before it sends USER. After USER gets
            ' 331 and PASS gets 332, the client sends the account, and 230 completes the login.
            Using canned As New CannedFtpServer("120 Ready soon." & vbCrLf & "220 Ready.", "331 Password.", "332 Account.", "230 Logged in.")
                Using client As New FtpClient()
                    client.Connect("127.0.0.1", canned.Port, "u", "p", "acct")
                    Assert.True(client.Connected)
                End Using
                ' The canned server records only the lines it answers, so the QUIT sent on dispose
                ' ends up in its drain loop and never in Received.
                Assert.Equal({"USER u", "PASS p", "ACCT acct"}, canned.Received.GetRange(0, 3).ToArray())
            End Using
        End Sub

        <Fact>
        Public Sub AccountAnsweredWithA3xxFailsTheLogin()
            ' A second 332 after ACCT is not taken as success: the login fails, and that reply
            ' travels on the exception.
            Using canned As New CannedFtpServer("220 Ready.", "331 Password.", "332 Account.", "332 Again.")
                Using client As New FtpClient()
                    Dim ex As FtpException = Assert.Throws(Of FtpException)(Sub() client.Connect("127.0.0.1", canned.Port, "u", "p", "acct"))
                    Assert.Equal(332, ex.FtpCommandReply.ReplyCode)
                    Assert.False(client.Connected)
                End Using
            End Using
        End Sub

        <Fact>
        Public Sub AccountAskedForButNotGivenFailsTheLogin()
            Using canned As New CannedFtpServer("220 Ready.", "331 Password.", "332 Account.")
                Using client As New FtpClient()
                    ' No account is passed here, so the 332 after PASS cannot be answered, and the
                    ' login fails with that reply.
                    Dim ex As FtpException = Assert.Throws(Of FtpException)(Sub() client.Connect("127.0.0.1", canned.Port, "u", "p"))
                    Assert.Equal(332, ex.FtpCommandReply.ReplyCode)
                    Assert.False(client.Connected)
                End Using
            End Using
        End Sub

        <Fact>
        Public Sub AutoFallsBackToPortWhenPassiveIsRefused()
            ' Replies in order: USER gets 230, the next command gets 200, PASV gets 502, PORT gets
            ' 200 and RETR gets 550.
            Using canned As New CannedFtpServer("220 Ready.", "230 Logged in.", "200 Type set.", "502 No passive.", "200 Port set.", "550 No such file.")
                Using client As New FtpClient()
                    client.Connect("127.0.0.1", canned.Port, "u", Nothing)
                    Dim ex As FtpException = Assert.Throws(Of FtpException)(Sub() client.RemoteFile.Download("x", New IO.MemoryStream()))
                    Assert.Equal(550, ex.FtpCommandReply.ReplyCode)
                End Using
                ' Auto tries passive mode first, and the 502 makes it fall back to an active PORT.
                Assert.Equal("PASV", canned.Received(2))
                ' Only the address part is fixed, because the port bytes depend on the listener
                ' the client opens.
                Assert.StartsWith("PORT 127,0,0,1,", canned.Received(3))
                ' RETR is still sent after the fallback, and its 550 is what the download throws,
                ' since the canned server only reads and writes lines and never opens a data
                ' connection.
                Assert.Equal("RETR x", canned.Received(4))
            End Using
        End Sub

        <Fact>
        Public Sub OutboundFailsWhenPassiveIsRefused()
            Using canned As New CannedFtpServer("220 Ready.", "230 Logged in.", "200 Type set.", "502 No passive.")
                Using client As New FtpClient()
                    ' Outbound allows passive mode only, so the refused PASV is not retried with
                    ' PORT, and its 502 becomes the failure.
                    client.DataConnectionType = DataConnectionType.Outbound
                    client.Connect("127.0.0.1", canned.Port, "u", Nothing)
                    Dim ex As FtpException = Assert.Throws(Of FtpException)(Sub() client.RemoteFile.Download("x", New IO.MemoryStream()))
                    Assert.Equal(502, ex.FtpCommandReply.ReplyCode)
                End Using
            End Using
        End Sub

        <Fact>
        Public Sub ListedYearIsKeptForATimeAheadOfTheClock()
            ' The time is two hours ahead of the clock, unlike the yearless Unix case, where a
            ' future time has to move to an earlier year.
            Dim ahead As Date = Date.Now.AddHours(2)
            ' This is an MS-DOS line with a four-digit year, formatted in the invariant culture so
            ' the AM or PM suffix is spelled in English.
            Dim line As String = ahead.ToString("MM-dd-yyyy  hh:mmtt", Globalization.CultureInfo.InvariantCulture) & "       1234 file.txt"
            Dim item As DirectoryListItem = DirectoryListParser.ParseDirectoryList(New String() {line})(0)
            ' The listed year is kept even though the time is later than now, and seconds are 0
            ' because the listing shows only minutes.
            Assert.Equal(New Date(ahead.Year, ahead.Month, ahead.Day, ahead.Hour, ahead.Minute, 0), item.DateTime)
        End Sub

    End Class

End Namespace

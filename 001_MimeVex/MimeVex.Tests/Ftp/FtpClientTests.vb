Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports MimeVex.Web.UI.Ftp

Namespace FtpTests

    ''' <summary>
    ''' FtpClient sessions, single files, folders, trees, data connection modes, the trace, the
    ''' designer component and FtpWebRequest against pyftpdlib on 127.0.0.1.
    ''' </summary>
    Public Class FtpClientTests
        Implements IClassFixture(Of FtpServerFixture)

        ''' <summary>
        ''' One fixture instance serves every test in this class, so tests that touch remote files
        ''' each use their own names.
        ''' </summary>
        Private ReadOnly server As FtpServerFixture

        Public Sub New(server As FtpServerFixture)
            Me.server = server
        End Sub

        ''' <summary>
        ''' These fixed bytes are used for binary round trips. Each test compares the whole array,
        ''' so any byte a transfer changes, drops or adds fails it.
        ''' </summary>
        Private Shared ReadOnly binaryData As Byte() = {0, 1, 13, 10, 10, 255, 13, 65, 10}

        ''' <summary>
        ''' Records each CommandTraced entry as its entry type name, a space and its text, the form
        ''' the asserts match, such as "Command USER user". Call it before the action to be traced,
        ''' since only later events are caught; the lock keeps adds from events raised on other
        ''' threads from overlapping.
        ''' </summary>
        Private Shared Function Traced(client As FtpClient) As List(Of String)
            Dim entries As New List(Of String)
            AddHandler client.CommandTraced, Sub(s, e)
                                                 SyncLock entries
                                                     entries.Add(e.EntryType.ToString() & " " & e.Text)
                                                 End SyncLock
                                             End Sub
            Return entries
        End Function

        <Fact>
        Public Sub ConnectLogsInAndDisconnectQuits()
            Dim client As New FtpClient()
            Dim entries As List(Of String) = Traced(client)
            client.Connect(Host, server.Port, UserName, Password)
            Assert.True(client.Connected)

            client.Disconnect()
            Assert.False(client.Connected)
            ' The trace shows USER with its argument but replaces the password with four
            ' asterisks, as the next assert requires.
            Assert.Contains("Command USER user", entries)
            Assert.Contains("Command PASS ****", entries)
            ' Replies are traced as CommandReply followed by the code: 230 after login and 221
            ' after QUIT.
            Assert.Contains(entries, Function(t) t.StartsWith("CommandReply 230"))
            Assert.Contains("Command QUIT", entries)
            Assert.Contains(entries, Function(t) t.StartsWith("CommandReply 221"))
        End Sub

        <Fact>
        Public Sub WrongPasswordFailsWithTheReplyAndLeavesNoConnection()
            Using client As New FtpClient()
                ' A refused login surfaces as an FtpException carrying the server reply, 530 here.
                ' It must leave Connected False rather than a half-open session.
                Dim ex As FtpException = Assert.Throws(Of FtpException)(Sub() client.Connect(Host, server.Port, UserName, "wrong"))
                Assert.Equal(530, ex.FtpCommandReply.ReplyCode)
                Assert.False(client.Connected)
            End Using
        End Sub

        <Fact>
        Public Sub BeginConnectRaisesConnectCompleted()
            Using client As New FtpClient()
                Dim completed As New ManualResetEvent(False)
                AddHandler client.ConnectCompleted, Sub(s, e) completed.Set()
                ' BeginConnect returns at once. The test waits up to 20 seconds for
                ' ConnectCompleted, then calls EndConnect to finish the call before checking
                ' Connected.
                Dim result As IAsyncResult = client.BeginConnect(Host, server.Port, UserName, Password)
                Assert.True(completed.WaitOne(20000))
                client.EndConnect(result)
                Assert.True(client.Connected)
            End Using
        End Sub

        <Fact>
        Public Sub ServerInformationQuoteAndSiteCommands()
            Using client As FtpClient = server.Connect()
                ' The system info is the reply text after the code, with its leading space
                ' included.
                Assert.Equal(" UNIX Type: L8", client.GetRemoteSystemInfo())
                Assert.Equal(" UNIX Type: L8", client.EndGetRemoteSystemInfo(client.BeginGetRemoteSystemInfo()))
                ' The status reply spans several lines. The async result must end with the closing
                ' 211 line, and the sync one starts with the text after the first 211, keeping the
                ' hyphen that marks a continued reply.
                Assert.EndsWith("211 End of status.", client.EndGetRemoteStatus(client.BeginGetRemoteStatus()))
                Assert.StartsWith("-FTP server status:", client.GetRemoteStatus())
                ' A quoted command's reply is returned whatever its code.
                Assert.StartsWith("500", client.SendQuoteCommand("XYZZ"))
                Assert.StartsWith("200", client.EndSendQuoteCommand(client.BeginSendQuoteCommand("NOOP")))
                Assert.Contains("HELP", client.SendSiteCommand("HELP"))
                ' Unlike quoted commands, SITE throws on an error reply. ReplyCode \ 100 keeps
                ' only the reply class, so 500 and 502 both give 5 and pass.
                Dim ex As FtpException = Assert.Throws(Of FtpException)(Function() client.SendSiteCommand("NOSUCH"))
                Assert.Equal(5, ex.FtpCommandReply.ReplyCode \ 100)
            End Using
        End Sub

        <Fact>
        Public Sub AbortWhenIdleIsAccepted()
            Using client As FtpClient = server.Connect()
                ' Abort with no transfer running must be accepted in both its sync and async
                ' forms, and must leave the session able to run further commands.
                client.Abort()
                client.EndAbort(client.BeginAbort())
                Assert.Equal(" UNIX Type: L8", client.GetRemoteSystemInfo())
            End Using
        End Sub

        <Fact>
        Public Sub BinaryUploadAndDownloadKeepEveryByte()
            Dim local As String = IO.Path.GetTempFileName()
            Try
                IO.File.WriteAllBytes(local, binaryData)
                Using client As FtpClient = server.Connect()
                    client.RemoteFile.TransferMode = TransferMode.Binary
                    ' Upload returns the name the file was stored under, which here is the name
                    ' asked for.
                    Assert.Equal("bin.dat", client.RemoteFile.Upload(local, "bin.dat"))
                    Assert.Equal(binaryData, IO.File.ReadAllBytes(server.RemotePath("bin.dat")))

                    ' A longer local file is replaced, not overwritten in place.
                    IO.File.WriteAllBytes(local, New Byte(99) {})
                    client.RemoteFile.Download("bin.dat", local)
                    Assert.Equal(binaryData, IO.File.ReadAllBytes(local))

                    Dim data As New IO.MemoryStream()
                    ' The async form also accepts a stream as its target, and the data must be
                    ' complete once EndDownload returns.
                    client.RemoteFile.EndDownload(client.RemoteFile.BeginDownload("bin.dat", data, Nothing))
                    Assert.Equal(binaryData, data.ToArray())
                End Using
            Finally
                IO.File.Delete(local)
            End Try
        End Sub

        <Fact>
        Public Sub AsciiModeSendsTypeAAndTheServerConvertsLineEnds()
            ' The remote file uses LF line ends. An ASCII mode transfer delivers CRLF, the FTP
            ' line end, so the assert proves the line ends were converted.
            IO.File.WriteAllText(server.RemotePath("lines.txt"), "a" & vbLf & "b" & vbLf)
            Using client As FtpClient = server.Connect()
                Dim entries As List(Of String) = Traced(client)
                client.RemoteFile.TransferMode = TransferMode.Binary
                ' After switching from Binary to Ascii, the trace must show TYPE A sent to the
                ' server.
                client.RemoteFile.TransferMode = TransferMode.Ascii
                Dim data As New IO.MemoryStream()
                client.RemoteFile.Download("lines.txt", data)
                Assert.Equal("a" & vbCrLf & "b" & vbCrLf, Encoding.ASCII.GetString(data.ToArray()))
                Assert.Contains("Command TYPE A", entries)
            End Using
        End Sub

        <Fact>
        Public Sub StoreUniqueAppendRenameDeleteAndExists()
            Using client As FtpClient = server.Connect()
                client.RemoteFile.TransferMode = TransferMode.Binary
                ' An empty remote name lets the server choose one. The returned name must be
                ' non-empty and point at the stored data.
                Dim name As String = client.RemoteFile.Upload(New IO.MemoryStream(Encoding.ASCII.GetBytes("unique")), "")
                Assert.False(String.IsNullOrEmpty(name))
                Assert.Equal("unique", IO.File.ReadAllText(server.RemotePath(name)))

                ' Append adds to the end of the existing file, giving unique followed by +more.
                client.RemoteFile.Append(New IO.MemoryStream(Encoding.ASCII.GetBytes("+more")), name)
                Assert.Equal("unique+more", IO.File.ReadAllText(server.RemotePath(name)))

                client.RemoteFile.Rename(name, "renamed.txt")
                Assert.True(client.RemoteFile.Exists("renamed.txt"))
                ' Exists is checked on both sides of the rename: true for the new name and false
                ' for the old one.
                Assert.False(client.RemoteFile.Exists(name))

                client.RemoteFile.Delete("renamed.txt")
                Assert.False(client.RemoteFile.Exists("renamed.txt"))
                ' A second delete of the same file must fail with an FtpException.
                Assert.Throws(Of FtpException)(Sub() client.RemoteFile.Delete("renamed.txt"))
            End Using
        End Sub

        <Fact>
        Public Sub RestartDownloadAndUploadResumeAtTheMarker()
            Dim local As String = IO.Path.GetTempFileName()
            Try
                IO.File.WriteAllText(server.RemotePath("resume.txt"), "0123456789")
                IO.File.WriteAllText(local, "01234")
                Using client As FtpClient = server.Connect()
                    client.RemoteFile.TransferMode = TransferMode.Binary
                    ' The local file holds the first 5 of 10 bytes and the marker is 5, so the
                    ' download appends 56789 to give the full text.
                    client.RemoteFile.RestartDownload("resume.txt", local, 5)
                    Assert.Equal("0123456789", IO.File.ReadAllText(local))

                    IO.File.WriteAllText(server.RemotePath("resume-up.txt"), "abc")
                    ' The stream holds all six bytes, with marker 3, over a 3-byte remote file. A
                    ' result of abcdef rather than abcabcdef shows that the first 3 stream bytes
                    ' were skipped, not sent again.
                    client.RemoteFile.RestartUpload(New IO.MemoryStream(Encoding.ASCII.GetBytes("abcdef")), "resume-up.txt", 3)
                    Assert.Equal("abcdef", IO.File.ReadAllText(server.RemotePath("resume-up.txt")))
                End Using
            Finally
                IO.File.Delete(local)
            End Try
        End Sub

        <Fact>
        Public Sub ModificationTimeListAndRemoteFileTime()
            Dim remote As String = server.RemotePath("old.bin")
            IO.File.WriteAllText(remote, "old")
            Dim stamp As New Date(2019, 3, 4, 5, 6, 7, DateTimeKind.Utc)
            IO.File.SetLastWriteTimeUtc(remote, stamp)
            Dim local As String = IO.Path.GetTempFileName()
            Try
                Using client As FtpClient = server.Connect()
                    ' Date equality ignores Kind, so this checks that the returned clock values
                    ' match the UTC stamp, 05:06:07, with no shift to local time.
                    Assert.Equal(New Date(2019, 3, 4, 5, 6, 7), client.RemoteFile.GetModificationTime("old.bin"))

                    ' The listing comes back as raw text, so the test only looks for the file name
                    ' and the year.
                    Dim listing As String = client.RemoteFile.EndList(client.RemoteFile.BeginList("old.bin"))
                    Assert.Contains("old.bin", listing)
                    Assert.Contains("2019", listing)

                    ' The local copy takes the listed date; a listing with a year carries no time.
                    client.RemoteFile.UseRemoteFileTime = True
                    client.RemoteFile.Download("old.bin", local)
                    Assert.Equal(New Date(2019, 3, 4), IO.File.GetLastWriteTime(local))
                End Using
            Finally
                IO.File.Delete(local)
            End Try
        End Sub

        <Fact>
        Public Sub DirectoriesAreMadeListedChangedAndRemoved()
            Using client As FtpClient = server.Connect()
                ' Names with spaces must reach the server intact.
                client.RemoteDirectory.Make("folder one")
                IO.File.WriteAllText(server.RemotePath("folder one/inside.txt"), "x")
                Assert.True(client.RemoteDirectory.Exists("folder one"))
                Assert.False(client.RemoteDirectory.Exists("no such folder"))

                client.RemoteDirectory.Change("folder one")
                ' The current directory is reported as an absolute path starting at the root.
                Assert.Equal("/folder one", client.RemoteDirectory.GetCurrent())

                Dim announced As New List(Of String)
                ' ListLineAvailable fires once per line, in the same order as the array List
                ' returns; the later assert compares the two.
                AddHandler client.RemoteDirectory.ListLineAvailable, Sub(s, e) announced.Add(e.ListLine)
                ' With Nothing as the argument, the listing covers the current directory, here the
                ' folder just entered.
                Dim lines() As String = client.RemoteDirectory.List(Nothing)
                Assert.Single(lines)
                Assert.EndsWith(" inside.txt", lines(0))
                Assert.Equal(lines, announced.ToArray())

                client.RemoteDirectory.ChangeToParent()
                Assert.Equal("/", client.RemoteDirectory.GetCurrent())
                ' Remove fails while the folder still holds a file and succeeds once it is empty.
                ' Changing into the folder afterwards must throw.
                Assert.Throws(Of FtpException)(Sub() client.RemoteDirectory.Remove("folder one"))
                IO.File.Delete(server.RemotePath("folder one/inside.txt"))
                client.RemoteDirectory.Remove("folder one")
                Assert.False(IO.Directory.Exists(server.RemotePath("folder one")))
                Assert.Throws(Of FtpException)(Sub() client.RemoteDirectory.Change("folder one"))
            End Using
        End Sub

        ''' <summary>
        ''' Rejects only skip.txt on download and accepts every file on upload, so the download
        ''' count below is one lower than the upload count.
        ''' </summary>
        Private Class SkipFileFilter
            Implements IFileFilter
            Public Function IsFileToBeDownloaded(item As DirectoryListItem) As Boolean Implements IFileFilter.IsFileToBeDownloaded
                Return item.Name <> "skip.txt"
            End Function
            Public Function IsFileToBeUploaded(fileName As String) As Boolean Implements IFileFilter.IsFileToBeUploaded
                Return True
            End Function
        End Class

        <Fact>
        Public Sub MultiFileCopiesAndRemovesTrees()
            Dim source As String = NewTempDirectory()
            Dim target As String = NewTempDirectory()
            Try
                IO.File.WriteAllText(IO.Path.Combine(source, "a.txt"), "a")
                IO.File.WriteAllText(IO.Path.Combine(source, "b c.txt"), "bc")
                IO.File.WriteAllText(IO.Path.Combine(source, "skip.txt"), "s")
                IO.Directory.CreateDirectory(IO.Path.Combine(source, "sub"))
                IO.File.WriteAllText(IO.Path.Combine(source, "sub", "y.txt"), "y")
                IO.File.WriteAllText(IO.Path.Combine(source, "sub", "x.log"), "x")

                Using client As FtpClient = server.Connect()
                    client.RemoteFile.TransferMode = TransferMode.Binary
                    Dim uploaded As New List(Of String)
                    AddHandler client.MultiFile.FileUploaded, Sub(s, e) uploaded.Add(e.RemotePath)
                    ' The pattern keeps only names ending in .txt: a.txt, b c.txt, skip.txt and
                    ' sub/y.txt, which makes four files. sub/x.log is never sent.
                    client.MultiFile.Upload(source, "/tree", True, New Regex("\.txt$"), Nothing)
                    Assert.Equal(4, uploaded.Count)
                    Assert.Equal("bc", IO.File.ReadAllText(server.RemotePath("tree/b c.txt")))
                    Assert.True(IO.File.Exists(server.RemotePath("tree/sub/y.txt")))
                    Assert.False(IO.File.Exists(server.RemotePath("tree/sub/x.log")))

                    Dim downloaded As New List(Of String)
                    AddHandler client.MultiFile.FileDownloaded, Sub(s, e) downloaded.Add(e.RemotePath)
                    ' With no pattern, SkipFileFilter decides which files to fetch. Of the four
                    ' remote files it drops skip.txt, leaving three.
                    client.MultiFile.Download("/tree", target, True, Nothing, New SkipFileFilter())
                    Assert.Equal(3, downloaded.Count)
                    Assert.Equal("bc", IO.File.ReadAllText(IO.Path.Combine(target, "b c.txt")))
                    Assert.Equal("y", IO.File.ReadAllText(IO.Path.Combine(target, "sub", "y.txt")))
                    Assert.False(IO.File.Exists(IO.Path.Combine(target, "skip.txt")))

                    Dim deleted As New List(Of String)
                    Dim removed As New List(Of String)
                    AddHandler client.MultiFile.FileDeleted, Sub(s, e) deleted.Add(e.RemotePath)
                    AddHandler client.MultiFile.DirectoryRemoved, Sub(s, e) removed.Add(e.RemotePath)
                    ' Remove deletes all four files and reports sub as a removed directory. /tree
                    ' itself is also gone, though DirectoryRemoved is expected to name only the
                    ' subfolder.
                    client.MultiFile.Remove("/tree")
                    Assert.Equal(4, deleted.Count)
                    Assert.Equal({"/tree/sub"}, removed.ToArray())
                    Assert.False(IO.Directory.Exists(server.RemotePath("tree")))
                End Using
            Finally
                IO.Directory.Delete(source, True)
                IO.Directory.Delete(target, True)
            End Try
        End Sub

        <Theory>
        <InlineData(DataConnectionType.Outbound, "Command PASV")>
        <InlineData(DataConnectionType.Inbound, "Command PORT 127,0,0,1,")>
        Public Sub EachDataConnectionTypeTransfers(type As DataConnectionType, command As String)
            Using client As FtpClient = server.Connect()
                Dim entries As List(Of String) = Traced(client)
                client.DataConnectionType = type
                client.RemoteFile.TransferMode = TransferMode.Binary
                ' Each case writes its own file, so the two runs do not overwrite each other.
                Dim name As String = "mode-" & type.ToString() & ".dat"
                client.RemoteFile.Upload(New IO.MemoryStream(binaryData), name)
                Dim data As New IO.MemoryStream()
                client.RemoteFile.Download(name, data)
                Assert.Equal(binaryData, data.ToArray())
                Assert.Contains(entries, Function(t) t.StartsWith(command))
                Assert.DoesNotContain(entries, Function(t) t.StartsWith(If(type = DataConnectionType.Outbound, "Command PORT", "Command PASV")))
            End Using
        End Sub

        <Fact>
        Public Sub TraceSwitchWritesEntriesToTheListeners()
            Dim output As New IO.StringWriter()
            Dim listener As New TextWriterTraceListener(output)
            ' Trace listeners are process-wide, so the listener is removed in Finally to stop
            ' later tests from writing into this test's output.
            System.Diagnostics.Trace.Listeners.Add(listener)
            Try
                Using client As FtpClient = server.Connect()
                    client.GetRemoteSystemInfo()
                End Using
            Finally
                System.Diagnostics.Trace.Listeners.Remove(listener)
            End Try
            Dim text As String = output.ToString()
            ' Entry lines list every argument, showing unset ones as Nothing. The exit line
            ' appends the return value after "returning ", so the leading space of the system info
            ' shows as a double space.
            Assert.Contains("Entering FtpClient.Connect(127.0.0.1, " & server.Port & ", user, Nothing, Nothing)", text)
            Assert.Contains("Exiting FtpClient.GetRemoteSystemInfo returning  UNIX Type: L8", text)
        End Sub

        <Fact>
        Public Sub ComponentConnectsUploadsAndDownloads()
            ' The component is configured through its properties and then connects with those
            ' values.
            Using component As New FtpClientComponent()
                component.ServerAddress = Host
                component.Port = server.Port
                component.UserName = UserName
                component.Password = Password
                component.TransferMode = TransferMode.Binary
                component.Connect()
                Assert.True(component.Connected)
                component.Upload(New IO.MemoryStream(binaryData), "component.dat")
                Dim local As String = IO.Path.GetTempFileName()
                Try
                    ' The component's async download can write straight to a local path.
                    component.EndDownload(component.BeginDownload("component.dat", local))
                    Assert.Equal(binaryData, IO.File.ReadAllBytes(local))
                Finally
                    IO.File.Delete(local)
                End Try
                component.Disconnect()
                Assert.False(component.Connected)
            End Using
        End Sub

        <Fact>
        Public Sub WebRequestDownloadsAndUploads()
            Dim prefix As String = "ftp://" & Host & ":" & server.Port & "/"
            ' RegisterPrefix maps this prefix to the library's creator, so WebRequest.Create
            ' returns the library's FtpWebRequest instead of the framework's. A later call for the
            ' same prefix returns False and keeps this mapping.
            WebRequest.RegisterPrefix(prefix, New FtpWebRequestCreator())

            ' The name has a space, which the server must get unescaped.
            Dim upload As WebRequest = WebRequest.Create(prefix & "web space.dat")
            upload.Method = "STOR"
            upload.Credentials = New NetworkCredential(UserName, Password)
            Dim requestStream As IO.Stream = upload.GetRequestStream()
            requestStream.Write(binaryData, 0, binaryData.Length)
            ' The response is fetched and closed before the remote file is checked.
            upload.GetResponse().Close()
            Assert.Equal(binaryData, IO.File.ReadAllBytes(server.RemotePath("web space.dat")))

            Dim download As WebRequest = WebRequest.Create(prefix & "web space.dat")
            download.Credentials = New NetworkCredential(UserName, Password)
            Dim data As New IO.MemoryStream()
            ' With no method set, the request downloads. This request type hands out the data
            ' through GetRequestStream, and the response is only fetched and closed afterwards.
            download.GetRequestStream().CopyTo(data)
            Dim response As WebResponse = download.GetResponse()
            response.Close()
            Assert.Equal(binaryData, data.ToArray())

            ' A URI without a path stores under a name the server picks.
            Dim unique As WebRequest = WebRequest.Create(prefix)
            unique.Method = "STOR"
            unique.Credentials = New NetworkCredential(UserName, Password)
            Dim uniqueData() As Byte = Encoding.ASCII.GetBytes("unique-web")
            unique.GetRequestStream().Write(uniqueData, 0, uniqueData.Length)
            unique.GetResponse().Close()
            ' The stored name is not known to the test, so the file is found by its content.
            Assert.Contains(IO.Directory.GetFiles(server.Root), Function(f) IO.File.ReadAllText(f) = "unique-web")
        End Sub

        <Fact>
        Public Sub WebRequestRefusedByTheServerDisconnects()
            Dim prefix As String = "ftp://" & Host & ":" & server.Port & "/"
            WebRequest.RegisterPrefix(prefix, New FtpWebRequestCreator())
            ' The loop tries one download of a file that does not exist and one upload into a
            ' folder that does not exist. Each must throw a WebException and leave both the
            ' control and the data connection closed.
            For Each name As String In {"missing.dat", "no-such-folder/up.dat"}
                Dim request As Web.UI.Ftp.FtpWebRequest = DirectCast(WebRequest.Create(prefix & name), Web.UI.Ftp.FtpWebRequest)
                If name.Contains("/") Then request.Method = "STOR"
                request.Credentials = New NetworkCredential(UserName, Password)
                Assert.Throws(Of WebException)(Function() request.GetRequestStream())
                Assert.False(request.FtpClient.Connected)
                Assert.False(request.FtpClient.FtpDataConnection.Connected)
            Next
        End Sub

        <Fact>
        Public Sub SharedShortcutsUseTheDefaultPort()
            Dim local As String = IO.Path.GetTempFileName()
            Try
                ' The shared shortcuts take no port, so a second server runs on port 21, the
                ' standard FTP port, for this test only.
                Using defaultPortServer As New FtpServerFixture(21)
                    IO.File.WriteAllBytes(local, binaryData)
                    FtpClient.Upload(Host, UserName, Password, TransferMode.Binary, local, "shared.dat")
                    Assert.Equal(binaryData, IO.File.ReadAllBytes(defaultPortServer.RemotePath("shared.dat")))
                    ' Deleting the local copy makes the download recreate it, so stale data cannot
                    ' pass the assert.
                    IO.File.Delete(local)
                    FtpClient.Download(Host, UserName, Password, TransferMode.Binary, "shared.dat", local)
                    Assert.Equal(binaryData, IO.File.ReadAllBytes(local))
                End Using
            Finally
                IO.File.Delete(local)
            End Try
        End Sub

        <Fact>
        Public Sub DirectoryNamedWithATrailingSlashExists()
            IO.Directory.CreateDirectory(server.RemotePath("slashed"))
            Try
                Using client As FtpClient = server.Connect()
                    ' A trailing slash on the path must not stop Exists from finding the folder.
                    Assert.True(client.RemoteDirectory.Exists("/slashed/"))
                End Using
            Finally
                IO.Directory.Delete(server.RemotePath("slashed"))
            End Try
        End Sub

    End Class

End Namespace

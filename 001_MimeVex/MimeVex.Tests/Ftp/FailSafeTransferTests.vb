Imports System.Text
Imports MimeVex.Web.UI.Ftp

Namespace FtpTests

    ''' <summary>
    ''' FailSafeTransfer retries across a server that is down, and resumes where the earlier data
    ''' ends.
    ''' </summary>
    Public Class FailSafeTransferTests
        Implements IClassFixture(Of FtpServerFixture)

        ''' <summary>
        ''' xUnit creates one FtpServerFixture for the class and passes it to every test, so a test
        ''' that stops the server must start it again.
        ''' </summary>
        Private ReadOnly server As FtpServerFixture

        Public Sub New(server As FtpServerFixture)
            Me.server = server
        End Sub

        <Fact>
        Public Sub DownloadRetriesAfterTheServerComesBackAndResumesAtTheLocalSize()
            ' The remote file has 10 bytes and the local copy holds its first 4. Resuming at the
            ' local size fetches the remaining six bytes, 456789, to give the full text.
            IO.File.WriteAllText(server.RemotePath("failsafe.txt"), "0123456789")
            Dim local As String = IO.Path.GetTempFileName()
            IO.File.WriteAllText(local, "0123")
            Dim errors As New List(Of FailSafeTransferEventArgs)
            ' The server is down for the first attempt only, because the TransferError handler
            ' restarts it. Exactly one error is expected, numbered retry 1 and carrying an
            ' FtpException.
            server.Stop()
            Try
                Dim transfer As New FailSafeTransfer(Host, server.Port, UserName, Password)
                transfer.RetryCount = 3
                transfer.RetryInterval = TimeSpan.FromMilliseconds(200)
                transfer.TransferMode = TransferMode.Binary
                AddHandler transfer.TransferError, Sub(s, e)
                                                       errors.Add(e)
                                                       server.Start()
                                                   End Sub
                transfer.Download("failsafe.txt", local)

                Assert.Equal("0123456789", IO.File.ReadAllText(local))
                Assert.Single(errors)
                Assert.Equal(1, errors(0).RetryNumber)
                Assert.IsType(Of FtpException)(errors(0).Exception)
            Finally
                ' If the handler never ran, the server is still stopped, so it is restarted here
                ' to keep the shared fixture usable.
                If errors.Count = 0 Then server.Start()
                IO.File.Delete(local)
            End Try
        End Sub

        <Fact>
        Public Sub UploadResumesAtTheRemoteSize()
            ' The remote copy holds the first 3 of the 6 local bytes. Resuming at the remote size
            ' starts at byte 3 of the local file and appends def to give abcdef.
            IO.File.WriteAllText(server.RemotePath("failsafe-up.txt"), "abc")
            Dim local As String = IO.Path.GetTempFileName()
            Try
                IO.File.WriteAllText(local, "abcdef")
                Dim transfer As New FailSafeTransfer(Host, server.Port, UserName, Password)
                transfer.RetryCount = 1
                transfer.TransferMode = TransferMode.Binary
                transfer.Upload(local, "failsafe-up.txt")
                Assert.Equal("abcdef", IO.File.ReadAllText(server.RemotePath("failsafe-up.txt")))
            Finally
                IO.File.Delete(local)
            End Try
        End Sub

        <Fact>
        Public Sub RetryLimitEndsWithAnFtpException()
            Dim transfer As New FailSafeTransfer(Host, FreePort(), UserName, Password)
            ' With RetryCount 2, the test expects exactly two attempts, each raising
            ' TransferError, before the last FtpException reaches the caller.
            transfer.RetryCount = 2
            transfer.RetryInterval = TimeSpan.FromMilliseconds(100)
            Dim attempts As Integer = 0
            AddHandler transfer.TransferError, Sub(s, e) attempts += 1
            Dim local As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
            Assert.Throws(Of FtpException)(Sub() transfer.Download("none.txt", local))
            Assert.Equal(2, attempts)
        End Sub

        <Fact>
        Public Sub RetryCountZeroRetriesUntilAborted()
            ' RetryCount is left unset here. The handler aborts on the third error, and the
            ' FtpException that ends Download must say it was aborted rather than report the
            ' connection failure.
            Dim transfer As New FailSafeTransfer(Host, FreePort(), UserName, Password)
            transfer.RetryInterval = TimeSpan.FromMilliseconds(100)
            Dim attempts As Integer = 0
            AddHandler transfer.TransferError, Sub(s, e)
                                                   attempts += 1
                                                   If attempts = 3 Then transfer.Abort()
                                               End Sub
            Dim local As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
            Dim ex As FtpException = Assert.Throws(Of FtpException)(Sub() transfer.Download("none.txt", local))
            Assert.Contains("aborted", ex.Message)
            Assert.Equal(3, attempts)
        End Sub

    End Class

End Namespace

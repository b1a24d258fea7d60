' Performs file operations on an FTP server by driving the command and data connections held by
' the FtpClient passed to the constructor. Every transfer follows the same sequence: set the
' transfer type, open the data connection, send the command, expect a preliminary reply, accept
' and move the data, then read a completion reply on the command connection. Each public
' synchronous method adds tracing and delegates to a private worker that takes an autoCloseStream
' flag deciding who closes the local stream. BeginXxx methods run those same workers through
' delegate BeginInvoke, the matching EndXxx methods recover the delegate to collect results or
' exceptions, and the default completion callbacks raise the XxxCompleted events. The remote file
' time used by UseRemoteFileTime is read from a directory listing rather than from the
' modification-time command.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Web.UI.Ftp

    Public Class RemoteFile

#Region " Declarations "
        ''' <summary>
        ''' Passed to TraceEntry and TraceExit so that every trace line from this type carries the
        ''' same label.
        ''' </summary>
        Const className As String = "RemoteFile"

        ''' <summary>
        ''' Buffer size for the BufferedStream that OpenFileStream wraps around every local file,
        ''' read or written, which is 32768 bytes (32 KiB).
        ''' </summary>
        Const fileBufferSize As Integer = 32768
        ''' <summary>
        ''' Only the starting capacity of the MemoryStream that collects a listing in List; a longer
        ''' listing makes the stream grow, so this value does not limit listing size.
        ''' </summary>
        Const receiveBufferSize As Integer = 32768

        ''' <summary>
        ''' Supplies the single command connection, the single data connection, the data connection
        ''' type and the SynchronizingObject that every operation here uses. Because all operations
        ''' share these two connections, each one assumes no other operation is using them at the
        ''' same moment.
        ''' </summary>
        Dim ftpClient As FtpClient
        ''' <summary>
        ''' Starts as Ascii, so a new instance transfers in text mode until TransferMode is set. The
        ''' value reaches the server only when SetTransferMode sends it at the start of the next
        ''' transfer.
        ''' </summary>
        Dim _transferMode As TransferMode = TransferMode.Ascii
        ''' <summary>
        ''' When True, the synchronous path-based Download and RestartDownload overloads stamp the
        ''' local file with the time taken from the remote listing after the transfer.
        ''' </summary>
        Dim _useRemoteFileTime As Boolean

        ''' <summary>
        ''' Each delegate matches the signature of one worker, so BeginInvoke can queue that worker
        ''' on a thread-pool thread, and the EndXxx method can recover the same delegate from the
        ''' AsyncResult to call EndInvoke.
        ''' </summary>
        Private Delegate Sub AppendCallback(ByVal sourceData As Stream, ByVal destinationPathName As String, ByVal autoCloseStream As Boolean)
        Private Delegate Sub DeleteCallback(ByVal pathName As String)
        ''' <summary>
        ''' Matches the private three-argument Download, so the stream-based and path-based
        ''' BeginDownload overloads both reach the worker that honours autoCloseStream.
        ''' </summary>
        Private Delegate Sub DownloadCallback(ByVal sourcePathName As String, ByVal destinationData As Stream, ByVal autoCloseStream As Boolean)
        ''' <summary>
        ''' Returns Date so that EndGetModificationTime can hand back the parsed time through
        ''' EndInvoke.
        ''' </summary>
        Private Delegate Function GetModificationTimeCallback(ByVal pathName As String) As Date
        ''' <summary>
        ''' Returns the listing text, which EndList obtains through EndInvoke.
        ''' </summary>
        Private Delegate Function ListCallback(ByVal pathName As String) As String
        Private Delegate Sub RenameCallback(ByVal oldPathName As String, ByVal newPathName As String)
        ''' <summary>
        ''' Carries the restart offset along with the autoClose flag so that both
        ''' BeginRestartDownload forms can reach the private worker.
        ''' </summary>
        Private Delegate Sub RestartDownloadCallback(ByVal sourcePathName As String, ByVal destinationData As Stream, ByVal restartMarker As Long, ByVal autoCloseStream As Boolean)
        Private Delegate Sub RestartUploadCallback(ByVal sourceData As Stream, ByVal destinationPathName As String, ByVal restartMarker As Long, ByVal autoCloseStream As Boolean)
        ''' <summary>
        ''' Returns String because Upload reports the final remote name, which the server assigns
        ''' when no destination name is given.
        ''' </summary>
        Private Delegate Function UploadCallback(ByVal sourceData As Stream, ByVal destinationPathName As String, ByVal autoCloseStream As Boolean) As String
#End Region

#Region " Events "
        ''' <summary>
        ''' Each XxxCompleted event fires only when the matching BeginXxx was called without a
        ''' caller-supplied AsyncCallback, because only the private XxxAsyncCallback methods raise
        ''' them.
        ''' </summary>
        Public Event AppendCompleted As FtpOperationCompletedEventHandler
        ''' <summary>
        ''' Relays progress reports from the shared data connection, keeping the original sender
        ''' rather than substituting this object.
        ''' </summary>
        Public Event DataTransferred As DataTransferredEventHandler
        Public Event DeleteCompleted As FtpOperationCompletedEventHandler
        Public Event DownloadCompleted As FtpOperationCompletedEventHandler
        Public Event GetModificationTimeCompleted As FtpOperationCompletedEventHandler
        Public Event ListCompleted As FtpOperationCompletedEventHandler
        Public Event RenameCompleted As FtpOperationCompletedEventHandler
        Public Event RestartDownloadCompleted As FtpOperationCompletedEventHandler
        Public Event RestartUploadCompleted As FtpOperationCompletedEventHandler
        Public Event UploadCompleted As FtpOperationCompletedEventHandler
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Friend, so instances come only from within the assembly, where the owning FtpClient
        ''' builds one around itself.
        ''' </summary>
        Friend Sub New(ByVal ftpClient As FtpClient)
            Me.ftpClient = ftpClient
            ' The handler is attached once, for the lifetime of this object, so progress from
            ' every transfer on that data connection, including transfers started elsewhere, is
            ' re-raised as DataTransferred here.
            AddHandler ftpClient.FtpDataConnection.DataTransferred, AddressOf OnDataTransferred
        End Sub
#End Region

#Region " Methods "
#Region " Append Methods "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Append from the input stream to the remote file</summary>
        ''' <param name="sourceData">The stream to append from</param>
        ''' <param name="destinationPathName">The name of the remote file</param>
        ''' <remarks>The remote file will be appended if it exists, or created if it does not exist</remarks>
        '''-------------------------------------------------------------------------------------------
        Public Sub Append(ByVal sourceData As Stream, ByVal destinationPathName As String)
            ' The stream belongs to the caller: the worker receives autoCloseStream False, so the
            ' stream stays open after the append succeeds or fails.
            Try
                TraceEntry(className, "Append", sourceData, destinationPathName)
                ' Overload resolution picks the private three-argument worker, which skips entry
                ' tracing because this method has already recorded it.
                Append(sourceData, destinationPathName, False)
            Catch ex As Exception
                Trace(ex)
                ' Every public method follows this pattern: it traces the exception and then
                ' rethrows it, so callers see the failure from the worker or from the FTP reply
                ' checks.
                Throw ex
            Finally
                TraceExit(className, "Append")
            End Try
        End Sub

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Append from the local file to the remote file</summary>
        ''' <param name="sourcePathName">The path name of the local file</param>
        ''' <param name="destinationPathName">The path name of the remote file</param>
        ''' <remarks>The remote file will be appended if it exists, or created if it does not exist</remarks>
        '''-------------------------------------------------------------------------------------------
        Public Sub Append(ByVal sourcePathName As String, ByVal destinationPathName As String)
            Try
                TraceEntry(className, "Append", sourcePathName, destinationPathName)
                ' The file is opened read-only through OpenFileStream, so a missing or locked file
                ' surfaces as an FtpException before any command reaches the server.
                Using sourceData As Stream = OpenFileStream(sourcePathName, True)
                    ' autoCloseStream True lets the worker close the file inside its own Finally;
                    ' the Using block then disposes a stream that is already closed.
                    Append(sourceData, destinationPathName, True)
                End Using
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Append")
            End Try
        End Sub

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Append from the input stream to the remote file</summary>
        ''' <param name="sourceData">The stream to append from</param>
        ''' <param name="destinationPathName">The name of the remote file</param>
        ''' <param name="autoCloseStream">True to automatically close the input stream, 
        ''' false to leave it open</param>
        '''-------------------------------------------------------------------------------------------
        Private Sub Append(ByVal sourceData As Stream, ByVal destinationPathName As String, _
            ByVal autoCloseStream As Boolean)
            Try
                ' The TYPE command is sent on every transfer, not once per session, so a change to
                ' TransferMode between calls takes effect on the next call.
                SetTransferMode()
                ' The data connection is prepared before APPE is sent, because the server may
                ' start its side of the connection as soon as it accepts the command.
                ftpClient.FtpCommandConnection.OpenDataConnection(ftpClient.FtpDataConnection, _
                    ftpClient.DataConnectionType)

                'send append command
                Dim appendCommand As New Commands.AppendCommand
                appendCommand.PathName = destinationPathName
                ' APPE adds to an existing remote file or creates the file, as the server decides;
                ' nothing on the client side checks whether the file exists.
                ftpClient.FtpCommandConnection.Send(appendCommand)

                'receive reply and prepare data connection if necessary
                Dim reply As Commands.FtpCommandReply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' Only a preliminary reply means the server is ready to transfer data; any other
                ' reply ends the call here, before Accept, and the Finally still disconnects the
                ' data connection.
                If Not reply.IsPositivePreliminaryReply Then
                    Dim message As String = "Failed to append - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                ' Holds a failure from the data connection so that the command connection's final
                ' reply can still be read; throwing straight away would leave that reply unread
                ' and out of step with the next command.
                Dim lastDataConnectionException As Exception
                ' Disconnecting the data socket is how the end of the uploaded data is signalled,
                ' so the server sends its final reply only after this step.
                Try
                    'Accept the incoming data connection
                    ftpClient.FtpDataConnection.Accept()

                    'send data
                    ftpClient.FtpDataConnection.Send(sourceData)

                    'close the data socket to signal end of file
                    ftpClient.FtpDataConnection.Disconnect()
                Catch ex As Exception
                    lastDataConnectionException = ex
                End Try

                'receive reply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' Reads one more reply when the server sends an intermediate one first, so that
                ' the completion check below looks at the real final status.
                If reply.IsPositiveIntermediateReply Then
                    reply = ftpClient.FtpCommandConnection.Receive()
                End If

                ' A negative final reply takes priority: its FtpException is thrown, and any saved
                ' data-connection exception is thrown only when the server reports success.
                If Not reply.IsPositiveCompletionReply Then
                    Dim message As String = "Failed to append - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'throw last exception, if any
                If lastDataConnectionException IsNot Nothing Then Throw lastDataConnectionException

            Finally
                ' This Disconnect runs on every exit, including failures before Accept, so the
                ' next operation never finds a data connection still open from this one.
                ftpClient.FtpDataConnection.Disconnect()
                ' The stream is closed here only when the worker owns it, that is, when a
                ' path-based overload opened the file.
                If autoCloseStream Then sourceData.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Default completion callback for every BeginAppend overload without an AsyncCallback
        ''' argument; it runs on the worker thread once Append returns or throws.
        ''' </summary>
        Private Sub AppendAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnAppendCompleted(asyncResult)
        End Sub

        ''' <summary>
        ''' Passes Nothing as the state object, which reaches callers as AsyncState on the returned
        ''' IAsyncResult.
        ''' </summary>
        Public Function BeginAppend(ByVal sourceData As Stream, ByVal destinationPathName As String) As IAsyncResult
            Return BeginAppend(sourceData, destinationPathName, Nothing)
        End Function

        Public Function BeginAppend(ByVal sourcePathName As String, ByVal destinationPathName As String) As IAsyncResult
            Return BeginAppend(sourcePathName, destinationPathName, Nothing)
        End Function

        Public Function BeginAppend(ByVal sourceData As Stream, ByVal destinationPathName As String, _
            ByVal stateObject As Object) As IAsyncResult
            ' Supplying AppendAsyncCallback here is what makes the AppendCompleted event fire;
            ' callers who pass their own callback to the four-argument overload get no event.
            Return BeginAppend(sourceData, destinationPathName, stateObject, AddressOf AppendAsyncCallback)
        End Function

        Public Function BeginAppend(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal stateObject As Object) As IAsyncResult
            Return BeginAppend(sourcePathName, destinationPathName, stateObject, AddressOf AppendAsyncCallback)
        End Function

        Public Function BeginAppend(ByVal sourceData As Stream, ByVal destinationPathName As String, _
            ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            ' AddressOf Append binds to the private three-argument overload, because that is the
            ' only Append whose signature matches AppendCallback.
            Dim callback As New AppendCallback(AddressOf Append)
            ' autoCloseStream is False because the caller owns the stream; the caller must keep it
            ' open until EndAppend returns.
            Return callback.BeginInvoke(sourceData, destinationPathName, False, asyncCallback, stateObject)
        End Function

        Public Function BeginAppend(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim callback As New AppendCallback(AddressOf Append)
            ' The local file is opened on the caller's thread before BeginInvoke, so a bad path
            ' throws straight from BeginAppend, and the worker closes the file when the append
            ' ends.
            Return callback.BeginInvoke(OpenFileStream(sourcePathName, True), destinationPathName, True, _
                asyncCallback, stateObject)
        End Function
#End Region

#Region " Delete Methods "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Delete the remote file</summary>
        ''' <param name="pathName">The name of the remote file</param>
        '''-------------------------------------------------------------------------------------------
        Public Sub Delete(ByVal pathName As String)
            ' Delete has no async-only worker: BeginDelete invokes this public method directly, so
            ' asynchronous deletes are traced as well.
            Try
                TraceEntry(className, "Delete", pathName)

                Dim deleteCommand As New Commands.DeleteCommand
                deleteCommand.PathName = pathName
                ' DELE uses only the command connection; no data connection or transfer type is
                ' involved.
                ftpClient.FtpCommandConnection.Send(deleteCommand)

                Dim reply As Commands.FtpCommandReply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' Anything other than a completion reply, including a missing file or refused
                ' permission, becomes an FtpException that carries the reply.
                If Not reply.IsPositiveCompletionReply Then
                    Dim message As String = "Failed to delete file - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Delete")
            End Try
        End Sub

        ''' <summary>
        ''' Raises DeleteCompleted on the worker thread, or posts it through SynchronizingObject
        ''' when one is set.
        ''' </summary>
        Private Sub DeleteAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnDeleteCompleted(asyncResult)
        End Sub

        Public Function BeginDelete(ByVal pathName As String) As IAsyncResult
            Return BeginDelete(pathName, Nothing)
        End Function

        Public Function BeginDelete(ByVal pathName As String, ByVal stateObject As Object) As IAsyncResult
            Return BeginDelete(pathName, stateObject, AddressOf DeleteAsyncCallback)
        End Function

        Public Function BeginDelete(ByVal pathName As String, ByVal stateObject As Object, _
            ByVal asyncCallback As AsyncCallback) As IAsyncResult
            ' The delegate targets the public Delete, so EndDelete rethrows whatever Delete threw,
            ' including FtpException.
            Dim callback As New DeleteCallback(AddressOf Delete)
            Return callback.BeginInvoke(pathName, asyncCallback, stateObject)
        End Function
#End Region

#Region " Download Methods "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Download to the output stream from the remote file</summary>
        ''' <param name="sourcePathName">The name of the remote file</param>
        ''' <param name="destinationData">The stream to download to; must be open and writable</param>
        '''-------------------------------------------------------------------------------------------
        Public Sub Download(ByVal sourcePathName As String, ByVal destinationData As Stream)
            Try
                TraceEntry(className, "Download", sourcePathName, destinationData)
                ' autoCloseStream False leaves the destination stream open and positioned after
                ' the last byte written, so the caller can keep using it.
                Download(sourcePathName, destinationData, False)
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Download")
            End Try
        End Sub

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Download to the local file from the remote file</summary>
        ''' <param name="sourcePathName">The name of the remote file</param>
        ''' <param name="destinationPathName">The name of the local file</param>
        ''' <remarks>If the local file exists, it will be overwritten; otherwise, it will be created.
        ''' If UseRemoteFileTime is True, the local file's creation, last write, and last access
        ''' times will be set to the remote file's modification time.</remarks>
        '''-------------------------------------------------------------------------------------------
        Public Sub Download(ByVal sourcePathName As String, ByVal destinationPathName As String)
            Try
                TraceEntry(className, "Download", sourcePathName, destinationPathName)

                ' OpenFileStream opens with write access, creating the file if it is absent.
                Using destinationData As Stream = OpenFileStream(destinationPathName, False)
                    ' The open keeps an existing file's bytes; a whole download replaces them.
                    destinationData.SetLength(0)
                    Download(sourcePathName, destinationData, True)
                End Using

                ' The file time is set only after the Using block has closed the file, so later
                ' writes cannot move the last-write time. This step issues a second
                ' data-connection operation, a LIST, after the download.
                If _useRemoteFileTime Then
                    SetLocalFileTimeToRemoteFileTime(sourcePathName, destinationPathName)
                End If
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Download")
            End Try
        End Sub

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Download to the output stream from the remote file</summary>
        ''' <param name="sourcePathName">The name of the remote file</param>
        ''' <param name="destinationData">The stream to download to; must be open and writable</param>
        ''' <param name="autoCloseStream">True to automatically close the output stream, 
        ''' false to keep it open</param>
        '''-------------------------------------------------------------------------------------------
        Private Sub Download(ByVal sourcePathName As String, ByVal destinationData As Stream, _
            ByVal autoCloseStream As Boolean)
            Try
                ' Sets the TYPE before RETR, so the server converts line endings in Ascii mode and
                ' sends raw bytes in Binary mode.
                SetTransferMode()
                ' The data connection is opened before RETR so that it is ready when the server
                ' answers with its preliminary reply.
                ftpClient.FtpCommandConnection.OpenDataConnection(ftpClient.FtpDataConnection, _
                    ftpClient.DataConnectionType)

                'send download command
                Dim retrieveCommand As New Commands.RetrieveCommand
                retrieveCommand.PathName = sourcePathName
                ftpClient.FtpCommandConnection.Send(retrieveCommand)

                'receive reply and prepare data connection if necessary
                Dim reply As Commands.FtpCommandReply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' A missing remote file normally fails here, before any byte is written to the
                ' destination.
                If Not reply.IsPositivePreliminaryReply Then
                    Dim message As String = "Failed to download - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                Dim lastDataConnectionException As Exception
                ' Receive writes into destinationData at its current position; the stream is not
                ' rewound, so a caller-supplied stream must already be positioned where the data
                ' should go.
                Try
                    'Accept the incoming data connection
                    ftpClient.FtpDataConnection.Accept()

                    'receive data
                    ftpClient.FtpDataConnection.Receive(destinationData)

                    'close the data socket to signal end of file
                    ftpClient.FtpDataConnection.Disconnect()
                Catch ex As Exception
                    lastDataConnectionException = ex
                End Try

                ' The flush pushes BufferedStream contents to the underlying file before the final
                ' reply is checked, so data already received is written even if that check throws.
                destinationData.Flush()

                'receive reply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' Consumes one intermediate reply when it precedes the completion reply, the same
                ' handling that Append and Upload use.
                If reply.IsPositiveIntermediateReply Then
                    reply = ftpClient.FtpCommandConnection.Receive()
                End If

                If Not reply.IsPositiveCompletionReply Then
                    Dim message As String = "Failed to download - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'throw last exception, if any
                If lastDataConnectionException IsNot Nothing Then Throw lastDataConnectionException

            Finally
                ftpClient.FtpDataConnection.Disconnect()
                ' Closes only streams opened by the path-based overloads; caller-supplied streams
                ' stay open.
                If autoCloseStream Then destinationData.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Raises DownloadCompleted once the worker finishes, whether it succeeded or failed; the
        ''' handler learns which by calling EndDownload.
        ''' </summary>
        Private Sub DownloadAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnDownloadCompleted(asyncResult)
        End Sub

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationData As Stream) As IAsyncResult
            Return BeginDownload(sourcePathName, destinationData, Nothing)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationPathName As String) As IAsyncResult
            Return BeginDownload(sourcePathName, destinationPathName, Nothing)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationData As Stream, _
            ByVal stateObject As Object) As IAsyncResult
            Return BeginDownload(sourcePathName, destinationData, stateObject, AddressOf DownloadAsyncCallback)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal stateObject As Object) As IAsyncResult
            Return BeginDownload(sourcePathName, destinationPathName, stateObject, AddressOf DownloadAsyncCallback)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationData As Stream, _
            ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            ' Reaches the private worker directly, so this path skips entry and exit tracing.
            Dim callback As New DownloadCallback(AddressOf Download)
            Return callback.BeginInvoke(sourcePathName, destinationData, False, _
                asyncCallback, stateObject)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim callback As New DownloadCallback(AddressOf Download)
            ' The file is opened and truncated on the caller's thread, so an existing local file
            ' is already emptied by the time BeginDownload returns, even if the download later
            ' fails.
            Dim destinationData As Stream = OpenFileStream(destinationPathName, False)
            destinationData.SetLength(0)
            ' This route ends with the private Download, which does not look at UseRemoteFileTime,
            ' so the local file keeps the times the file system gives it.
            Return callback.BeginInvoke(sourcePathName, destinationData, True, _
                asyncCallback, stateObject)
        End Function
#End Region

#Region " GetModificationTime Methods "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Get the remote file's modification time</summary>
        ''' <param name="pathName">The name of the remote file</param>
        ''' <returns>The remote file's modification time</returns>
        ''' <remarks>This method uses the FTP MDTM extension</remarks>
        '''-------------------------------------------------------------------------------------------
        Public Function GetModificationTime(ByVal pathName As String) As Date
            ' Starts at Date.MinValue so that TraceExit in the Finally has a value to log even
            ' when the call fails before parsing.
            Dim modificationTime As Date = Date.MinValue
            Try
                TraceEntry(className, "GetModificationTime", pathName)

                Dim modificationTimeCommand As New Commands.FileModificationTimeCommand
                modificationTimeCommand.PathName = pathName
                ' Sends MDTM on the command connection only; the reply carries the time as text
                ' instead of using a data connection.
                ftpClient.FtpCommandConnection.Send(modificationTimeCommand)

                Dim reply As Commands.FtpCommandReply
                reply = ftpClient.FtpCommandConnection.Receive()
                If Not reply.IsPositiveCompletionReply Then
                    Dim message As String = "Failed to get file modification time  - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'parse reply text into date and time

                Dim year, month, day, hour, minute, second, fraction As String
                ' Parsing reads fixed character positions: four digits of year, then two digits
                ' each of month, day, hour, minute and second, which makes 14 characters.
                Dim time As String = reply.Text.Trim

                Try
                    ' A reply shorter than 14 characters makes Substring throw
                    ' ArgumentOutOfRangeException, which the Catch below wraps as an FtpException.
                    year = time.Substring(0, 4)
                    month = time.Substring(4, 2)
                    day = time.Substring(6, 2)
                    hour = time.Substring(8, 2)
                    minute = time.Substring(10, 2)
                    second = time.Substring(12, 2)
                    fraction = "0"
                    ' Fractional seconds are used only when character 14 is a dot and at least one
                    ' character follows it. The 14-digit form alone, or a trailing dot with
                    ' nothing after it, gives a fraction of "0".
                    If time.Length > 15 AndAlso time.Chars(14) = "."c Then
                        fraction = time.Substring(15)
                    End If

                    ' The fraction digits are parsed as a whole number and passed as milliseconds:
                    ' a suffix of ".250" gives 250 ms and ".5" gives 5 ms. Values that do not fit
                    ' the Date constructor's ranges throw ArgumentOutOfRangeException. The result
                    ' has DateTimeKind Unspecified.
                    modificationTime = New Date(Integer.Parse(year), Integer.Parse(month), _
                        Integer.Parse(day), Integer.Parse(hour), Integer.Parse(minute), Integer.Parse(second), _
                        Integer.Parse(fraction))
                Catch ex As Exception
                    ' Non-numeric digits or out-of-range fields end up here, and the raw reply
                    ' text is kept in the message to help diagnosis.
                    Dim message As String = "Failed to parse modification time " & time & " - " & ex.ToString
                    Trace(message)
                    Throw New FtpException(message, ex)
                End Try

                Return modificationTime
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                ' Disconnects the data connection even though MDTM never opens one, so the call
                ' leaves that connection closed whatever state it was in before.
                ftpClient.FtpDataConnection.Disconnect()
                TraceExit(className, "GetModificationTime", modificationTime)
            End Try
        End Function

        Private Sub GetModificationTimeAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnGetModificationTimeCompleted(asyncResult)
        End Sub

        Public Function BeginGetModificationTime(ByVal pathName As String) As IAsyncResult
            Return BeginGetModificationTime(pathName, Nothing)
        End Function

        Public Function BeginGetModificationTime(ByVal pathName As String, ByVal stateObject As Object) As IAsyncResult
            Return BeginGetModificationTime(pathName, stateObject, AddressOf GetModificationTimeAsyncCallback)
        End Function

        Public Function BeginGetModificationTime(ByVal pathName As String, ByVal stateObject As Object, _
            ByVal asyncCallback As AsyncCallback) As IAsyncResult
            ' Points at the public GetModificationTime, so EndGetModificationTime returns the
            ' parsed Date or rethrows its FtpException.
            Dim callback As New GetModificationTimeCallback(AddressOf GetModificationTime)
            Return callback.BeginInvoke(pathName, asyncCallback, stateObject)
        End Function

#End Region

#Region " GetRemoteFileTime Method "
        ''' <summary>
        ''' Gets the remote time from a LIST of the single path, not from MDTM, so it works on
        ''' servers without that extension. Its precision is whatever the listing format shows.
        ''' </summary>
        Private Function GetRemoteFileTime(ByVal remoteFileName As String) As Date

            Dim directoryList As String
            Dim remoteFileTime As Date
            Dim directoryListItem As DirectoryListItem

            ' Reuses the public List, so the listing is traced and any server error reaches the
            ' caller as an FtpException.
            directoryList = Me.List(remoteFileName)
            ' The whole listing text goes to the parser, which is expected to find a single entry,
            ' the one for remoteFileName.
            directoryListItem = DirectoryListParser.ParseDirectoryListItem(directoryList)
            remoteFileTime = directoryListItem.DateTime
            If TraceEnabled = True Then Trace("Remote file time is " & remoteFileTime.ToString)

            Return remoteFileTime
        End Function
#End Region

#Region " List Methods "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Get the specified file listing from the remote file system</summary>
        ''' <param name="pathName">The name of the remote file</param>
        ''' <returns>The remote file listing</returns>
        '''-------------------------------------------------------------------------------------------
        Public Function List(ByVal pathName As String) As String
            Dim directory As String = Nothing
            Try
                TraceEntry(className, "List", pathName)

                ' List sends no TYPE command, so the listing travels in whatever mode the last
                ' transfer or SetTransferMode call selected.
                ftpClient.FtpCommandConnection.OpenDataConnection(ftpClient.FtpDataConnection, _
                    ftpClient.DataConnectionType)

                'send list command
                Dim listCommand As New Commands.ListCommand
                listCommand.PathName = pathName
                ' Sends LIST for one path; the reply lines arrive over the data connection, not in
                ' the command reply.
                ftpClient.FtpCommandConnection.Send(listCommand)

                'receive reply and prepare data connection if necessary
                Dim reply As Commands.FtpCommandReply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' A path the server cannot list fails here with an FtpException, which Exists
                ' turns into False.
                If Not reply.IsPositivePreliminaryReply Then
                    Dim message As String = "Failed to list file - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                ' The listing is collected fully in memory before it is decoded, so the whole text
                ' must fit in memory.
                Dim sourceData As New MemoryStream(receiveBufferSize)
                Dim lastDataConnectionException As Exception
                Try
                    'Accept the incoming data connection
                    ftpClient.FtpDataConnection.Accept()

                    'receive data
                    ftpClient.FtpDataConnection.Receive(sourceData)

                    'close the data socket to signal end of file
                    ftpClient.FtpDataConnection.Disconnect()
                Catch ex As Exception
                    lastDataConnectionException = ex
                End Try

                ' The stream is rewound because Receive leaves its position at the end of the
                ' written data, and reading from there would return an empty string.
                sourceData.Seek(0, SeekOrigin.Begin)
                ' Encoding.Default is the system ANSI code page on the .NET Framework, so listings
                ' with non-ASCII names decode according to the local machine's settings.
                Dim streamReader As New StreamReader(sourceData, Encoding.Default)

                'receive reply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' Unlike the transfer methods, List does not skip an intermediate reply; the first
                ' reply after the data must already be the completion reply.
                If Not reply.IsPositiveCompletionReply Then
                    Dim message As String = "Failed to list file - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'throw last exception, if any
                If lastDataConnectionException IsNot Nothing Then Throw lastDataConnectionException

                'read the listing text
                directory = streamReader.ReadToEnd()
                ' The text is read only after both reply checks pass, so a failed listing never
                ' returns partial text.
                Return directory

            Catch ex As Exception
                Trace(ex)
                Throw ex

            Finally
                ' Runs even after a successful transfer, where the data connection was already
                ' disconnected inside the inner Try.
                ftpClient.FtpDataConnection.Disconnect()
                TraceExit(className, "List", directory)
            End Try
        End Function

        Private Sub ListAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnListCompleted(asyncResult)
        End Sub

        Public Function BeginList(ByVal pathName As String) As IAsyncResult
            Return BeginList(pathName, Nothing)
        End Function

        Public Function BeginList(ByVal pathName As String, ByVal stateObject As Object) As IAsyncResult
            Return BeginList(pathName, stateObject, AddressOf ListAsyncCallback)
        End Function

        Public Function BeginList(ByVal pathName As String, ByVal stateObject As Object, _
            ByVal asyncCallback As AsyncCallback) As IAsyncResult
            ' BeginList uses the public List, so the asynchronous path is traced just like the
            ' synchronous one.
            Dim callback As New ListCallback(AddressOf List)
            Return callback.BeginInvoke(pathName, asyncCallback, stateObject)
        End Function

#End Region

#Region " Rename Methods "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Rename the old remote file to the new remote file</summary>
        ''' <param name="oldPathName">The old remote file name</param>
        ''' <param name="newPathName">The new remote file name</param>
        '''-------------------------------------------------------------------------------------------
        Public Sub Rename(ByVal oldPathName As String, ByVal newPathName As String)
            Try
                TraceEntry(className, "Rename", oldPathName, newPathName)

                'send rename from command
                Dim renameFromCommand As New Commands.RenameFromCommand
                renameFromCommand.PathName = oldPathName
                ' RNFR names the existing file; the server holds it pending until RNTO arrives, so
                ' the two commands must be sent in this order with nothing in between.
                ftpClient.FtpCommandConnection.Send(renameFromCommand)

                'Receive reply
                Dim reply As Commands.FtpCommandReply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' An intermediate reply is the expected answer to RNFR, meaning the server is
                ' waiting for the new name; a missing source file fails here, before RNTO is sent.
                If Not reply.IsPositiveIntermediateReply Then
                    Dim message As String = "Failed to rename file - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'send rename to command
                Dim renameToCommand As New Commands.RenameToCommand
                renameToCommand.PathName = newPathName
                ' RNTO completes the rename; whether an existing target is replaced is up to the
                ' server.
                ftpClient.FtpCommandConnection.Send(renameToCommand)

                'Receive reply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' A completion reply confirms the rename; any other reply leaves the outcome to
                ' the server and is reported as an FtpException.
                If Not reply.IsPositiveCompletionReply Then
                    Dim message As String = "Failed to rename file - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

            Catch ex As Exception
                Trace(ex)
                Throw ex

            Finally
                TraceExit(className, "Rename")
            End Try
        End Sub

        Private Sub RenameAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnRenameCompleted(asyncResult)
        End Sub

        Public Function BeginRename(ByVal oldPathName As String, ByVal newPathName As String) As IAsyncResult
            Return BeginRename(oldPathName, newPathName, Nothing)
        End Function

        Public Function BeginRename(ByVal oldPathName As String, ByVal newPathName As String, _
            ByVal stateObject As Object) As IAsyncResult
            Return BeginRename(oldPathName, newPathName, stateObject, AddressOf RenameAsyncCallback)
        End Function

        Public Function BeginRename(ByVal oldPathName As String, ByVal newPathName As String, _
            ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            ' Targets the public Rename, so both replies are checked in the worker, and EndRename
            ' rethrows the first failure.
            Dim callback As New RenameCallback(AddressOf Rename)
            Return callback.BeginInvoke(oldPathName, newPathName, asyncCallback, stateObject)
        End Function
#End Region

#Region " RestartDownload Methods "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Download to the output stream from the remote file at the specified offset</summary>
        ''' <param name="sourcePathName">The name of the remote file</param>
        ''' <param name="destinationData">The stream to download to; must be open and writable 
        ''' and seekable</param>
        ''' <param name="restartMarker">The offset in the remote file</param>
        '''-------------------------------------------------------------------------------------------
        Public Sub RestartDownload(ByVal sourcePathName As String, ByVal destinationData As Stream, _
            ByVal restartMarker As Long)
            Try
                TraceEntry(className, "RestartDownload", sourcePathName, destinationData, restartMarker)
                ' The caller's stream must be seekable and stays open afterwards because
                ' autoCloseStream is False.
                RestartDownload(sourcePathName, destinationData, restartMarker, False)
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "RestartDownload")
            End Try
        End Sub

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Download to the local file from the remote file at the specified offset</summary>
        ''' <param name="sourcePathName">The name of the remote file</param>
        ''' <param name="destinationPathName">The name of the local file</param>
        ''' <param name="restartMarker">The offset in the remote file</param>
        '''-------------------------------------------------------------------------------------------
        Public Sub RestartDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal restartMarker As Long)
            Try
                TraceEntry(className, "RestartDownload", sourcePathName, destinationPathName, restartMarker)
                ' The file is opened without truncation, so the bytes already downloaded before
                ' restartMarker are kept and the new data continues after them.
                Using destinationData As Stream = OpenFileStream(destinationPathName, False)
                    RestartDownload(sourcePathName, destinationData, restartMarker, True)
                End Using
                ' The remote time is applied after the partial download as well, which gives the
                ' local file the remote file's listed time even if it does not yet hold every
                ' byte.
                If _useRemoteFileTime Then
                    SetLocalFileTimeToRemoteFileTime(sourcePathName, destinationPathName)
                End If
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "RestartDownload")
            End Try
        End Sub

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Download to the output stream from the remote file at the specified offset</summary>
        ''' <param name="sourcePathName">The name of the remote file</param>
        ''' <param name="destinationData">The stream to download to; must be open and writable 
        ''' and seekable</param>
        ''' <param name="restartMarker">The offset in the remote file</param>
        ''' <param name="autoCloseStream">True to automatically close the output stream, 
        ''' false to keep it open</param>
        '''-------------------------------------------------------------------------------------------
        Private Sub RestartDownload(ByVal sourcePathName As String, ByVal destinationData As Stream, _
            ByVal restartMarker As Long, ByVal autoCloseStream As Boolean)
            Try
                ' TYPE must come before REST, because a REST marker is a byte offset whose meaning
                ' depends on the transfer mode, and Binary keeps local and remote offsets equal.
                SetTransferMode()
                ftpClient.FtpCommandConnection.OpenDataConnection(ftpClient.FtpDataConnection, _
                    ftpClient.DataConnectionType)

                'send restart command
                Dim restartCommand As New Commands.RestartCommand
                ' The marker is the number of bytes to skip in the remote file. For example, with
                ' a marker of 1000 the server starts sending at byte 1000.
                restartCommand.Marker = restartMarker
                ftpClient.FtpCommandConnection.Send(restartCommand)

                'receive reply
                Dim reply As Commands.FtpCommandReply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' The server answers REST with an intermediate reply; a server without restart
                ' support fails here, before RETR is sent.
                If Not reply.IsPositiveIntermediateReply Then
                    Dim message As String = "Failed to restart download - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'send the download command
                Dim retrieveCommand As New Commands.RetrieveCommand
                retrieveCommand.PathName = sourcePathName
                ' RETR must follow REST directly, because the server applies the marker to the
                ' next transfer command only.
                ftpClient.FtpCommandConnection.Send(retrieveCommand)

                'receive reply and prepare data connection if necessary
                reply = ftpClient.FtpCommandConnection.Receive()
                ' As in Download, only a preliminary reply lets the transfer go ahead.
                If Not reply.IsPositivePreliminaryReply Then
                    Dim message As String = "Failed to restart download - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                Dim lastDataConnectionException As Exception
                ' The destination is moved to the same offset as the marker before any data
                ' arrives, so remote byte 1000 lands at local offset 1000 and local bytes 0 to 999
                ' are left untouched. A non-seekable stream throws here, and that exception is
                ' saved until after the final reply.
                Try
                    'seek the position in the destination stream
                    destinationData.Seek(restartMarker, SeekOrigin.Begin)

                    'Accept the incoming data connection
                    ftpClient.FtpDataConnection.Accept()

                    'receive data
                    ftpClient.FtpDataConnection.Receive(destinationData)

                    'close the data socket to signal end of file
                    ftpClient.FtpDataConnection.Disconnect()
                Catch ex As Exception
                    lastDataConnectionException = ex
                End Try

                ' The flush happens before the reply check, so the bytes received are written to
                ' the file even when the server then reports an error.
                destinationData.Flush()

                'receive reply
                reply = ftpClient.FtpCommandConnection.Receive()
                If reply.IsPositiveIntermediateReply Then
                    reply = ftpClient.FtpCommandConnection.Receive()
                End If

                If Not reply.IsPositiveCompletionReply Then
                    Dim message As String = "Failed to restart download - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'throw last exception, if any
                If lastDataConnectionException IsNot Nothing Then Throw lastDataConnectionException

            Finally
                ftpClient.FtpDataConnection.Disconnect()
                ' Closes the local file only when the path-based overload opened it here.
                If autoCloseStream Then destinationData.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Raises RestartDownloadCompleted; the handler calls EndRestartDownload with the args'
        ''' IAsyncResult to learn whether the transfer failed.
        ''' </summary>
        Private Sub RestartDownloadAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnRestartDownloadCompleted(asyncResult)
        End Sub

        Public Function BeginRestartDownload(ByVal sourcePathName As String, ByVal destinationData As Stream, _
            ByVal restartMarker As Long) As IAsyncResult
            Return BeginRestartDownload(sourcePathName, destinationData, restartMarker, Nothing)
        End Function

        Public Function BeginRestartDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal restartMarker As Long) As IAsyncResult
            Return BeginRestartDownload(sourcePathName, destinationPathName, restartMarker, Nothing)
        End Function

        Public Function BeginRestartDownload(ByVal sourcePathName As String, ByVal destinationData As Stream, _
            ByVal restartMarker As Long, ByVal stateObject As Object) As IAsyncResult
            Return BeginRestartDownload(sourcePathName, destinationData, restartMarker, stateObject, _
                AddressOf RestartDownloadAsyncCallback)
        End Function

        Public Function BeginRestartDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal restartMarker As Long, ByVal stateObject As Object) As IAsyncResult
            Return BeginRestartDownload(sourcePathName, destinationPathName, restartMarker, stateObject, _
                AddressOf RestartDownloadAsyncCallback)
        End Function

        Public Function BeginRestartDownload(ByVal sourcePathName As String, ByVal destinationData As Stream, _
            ByVal restartMarker As Long, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) _
            As IAsyncResult
            Dim callback As New RestartDownloadCallback(AddressOf RestartDownload)
            ' autoCloseStream False: the caller must keep the stream open and unmoved until the
            ' operation ends.
            Return callback.BeginInvoke(sourcePathName, destinationData, restartMarker, False, _
                asyncCallback, stateObject)
        End Function

        Public Function BeginRestartDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal restartMarker As Long, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) _
            As IAsyncResult
            Dim callback As New RestartDownloadCallback(AddressOf RestartDownload)
            ' The file is opened on the calling thread and handed to the worker to close. Because
            ' this route skips the public overload, UseRemoteFileTime is not applied.
            Return callback.BeginInvoke(sourcePathName, OpenFileStream(destinationPathName, False), _
                restartMarker, True, asyncCallback, stateObject)
        End Function
#End Region

#Region " RestartUpload Methods "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Upload from the input stream to the remote file at the specified offset</summary>
        ''' <param name="sourceData">The stream to upload from</param>
        ''' <param name="destinationPathName">The name of the remote file</param>
        ''' <param name="restartMarker">The offset in the remote file</param>
        '''-------------------------------------------------------------------------------------------
        Public Sub RestartUpload(ByVal sourceData As Stream, ByVal destinationPathName As String, _
            ByVal restartMarker As Long)
            Try
                ' Traces the stream argument and offset on entry; the private worker does its own
                ' seeking, so the caller does not have to set the position first.
                TraceEntry(className, "RestartUpload", sourceData, destinationPathName, restartMarker)
                RestartUpload(sourceData, destinationPathName, restartMarker, False)
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "RestartUpload")
            End Try
        End Sub

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Upload from the local file to the remote file at the specified offset</summary>
        ''' <param name="sourcePathName">The path name of the local file</param>
        ''' <param name="destinationPathName">The name of the remote file</param>
        ''' <param name="restartMarker">The offset in the remote file</param>
        '''-------------------------------------------------------------------------------------------
        Public Sub RestartUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal restartMarker As Long)
            Try
                TraceEntry(className, "RestartUpload", sourcePathName, destinationPathName, restartMarker)
                ' The local file is opened read-only; the worker closes it once the transfer ends.
                Using sourceData As Stream = OpenFileStream(sourcePathName, True)
                    RestartUpload(sourceData, destinationPathName, restartMarker, True)
                End Using
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "RestartUpload")
            End Try
        End Sub

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Upload from the input stream to the file at the specified offset</summary>
        ''' <param name="sourceData">The stream to upload from</param>
        ''' <param name="destinationPathName">The name of the remote file</param>
        ''' <param name="restartMarker">The offset in the remote file</param>
        ''' <param name="autoCloseStream">True to automatically close the input stream, 
        ''' false to keep it open</param>
        '''-------------------------------------------------------------------------------------------
        Private Sub RestartUpload(ByVal sourceData As Stream, ByVal destinationPathName As String, _
                ByVal restartMarker As Long, ByVal autoCloseStream As Boolean)
            Try
                ' The mode must match the one used for the earlier, interrupted upload, or the
                ' marker offset will not match what the server already holds.
                SetTransferMode()
                ftpClient.FtpCommandConnection.OpenDataConnection(ftpClient.FtpDataConnection, _
                    ftpClient.DataConnectionType)

                'send restart command
                Dim restartCommand As New Commands.RestartCommand
                ' With a marker of 4096, the server is told to start writing the remote file at
                ' byte 4096.
                restartCommand.Marker = restartMarker
                ftpClient.FtpCommandConnection.Send(restartCommand)

                'receive reply
                Dim reply As Commands.FtpCommandReply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' The server must accept REST with an intermediate reply before STOR is sent;
                ' otherwise nothing is uploaded.
                If Not reply.IsPositiveIntermediateReply Then
                    Dim message As String = "Failed to restart upload - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'send the store command
                Dim storeCommand As New Commands.StoreCommand
                storeCommand.PathName = destinationPathName
                ' STOR with a pending marker continues the remote file at that offset instead of
                ' replacing the whole file.
                ftpClient.FtpCommandConnection.Send(storeCommand)

                'receive reply and prepare data connection if necessary
                reply = ftpClient.FtpCommandConnection.Receive()
                If Not reply.IsPositivePreliminaryReply Then
                    Dim message As String = "Failed to restart upload - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                Dim lastDataConnectionException As Exception
                ' The source is seeked to the same offset as the marker, so with a marker of 4096
                ' the data sent begins at local byte 4096. The source must be seekable, and a
                ' failed seek is saved and rethrown after the final reply is read.
                Try
                    'seek the position in the source stream
                    sourceData.Seek(restartMarker, SeekOrigin.Begin)

                    'Accept the incoming data connection
                    ftpClient.FtpDataConnection.Accept()

                    'send data
                    ftpClient.FtpDataConnection.Send(sourceData)

                    'close the data socket to signal end of file
                    ftpClient.FtpDataConnection.Disconnect()
                Catch ex As Exception
                    lastDataConnectionException = ex
                End Try

                'receive reply
                reply = ftpClient.FtpCommandConnection.Receive()
                If reply.IsPositiveIntermediateReply Then
                    reply = ftpClient.FtpCommandConnection.Receive()
                End If

                If Not reply.IsPositiveCompletionReply Then
                    Dim message As String = "Failed to restart upload - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'throw last exception, if any
                If lastDataConnectionException IsNot Nothing Then Throw lastDataConnectionException

            Finally
                ' Always disconnects the data connection, then closes the source only when this
                ' class opened it.
                ftpClient.FtpDataConnection.Disconnect()
                If autoCloseStream Then sourceData.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Raises RestartUploadCompleted; the handler calls EndRestartUpload with the args'
        ''' IAsyncResult to learn whether the upload failed.
        ''' </summary>
        Private Sub RestartUploadAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnRestartUploadCompleted(asyncResult)
        End Sub

        Public Function BeginRestartUpload(ByVal sourceData As Stream, ByVal destinationPathName As String, _
            ByVal restartMarker As Long) As IAsyncResult
            Return BeginRestartUpload(sourceData, destinationPathName, restartMarker, Nothing)
        End Function

        Public Function BeginRestartUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal restartMarker As Long) As IAsyncResult
            Return BeginRestartUpload(sourcePathName, destinationPathName, restartMarker, Nothing)
        End Function

        Public Function BeginRestartUpload(ByVal sourceData As Stream, ByVal destinationPathName As String, _
            ByVal restartMarker As Long, ByVal stateObject As Object) As IAsyncResult
            Return BeginRestartUpload(sourceData, destinationPathName, restartMarker, stateObject, _
                AddressOf RestartUploadAsyncCallback)
        End Function

        Public Function BeginRestartUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal restartMarker As Long, ByVal stateObject As Object) As IAsyncResult
            Return BeginRestartUpload(sourcePathName, destinationPathName, restartMarker, stateObject, _
                AddressOf RestartUploadAsyncCallback)
        End Function

        Public Function BeginRestartUpload(ByVal sourceData As Stream, ByVal destinationPathName As String, _
            ByVal restartMarker As Long, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim callback As New RestartUploadCallback(AddressOf RestartUpload)
            ' The caller's stream must stay open and unused until EndRestartUpload, because the
            ' worker seeks and reads it on another thread.
            Return callback.BeginInvoke(sourceData, destinationPathName, restartMarker, False, _
                asyncCallback, stateObject)
        End Function

        Public Function BeginRestartUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal restartMarker As Long, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim callback As New RestartUploadCallback(AddressOf RestartUpload)
            ' A missing local file makes OpenFileStream throw FtpException synchronously from this
            ' BeginRestartUpload, before anything is queued.
            Return callback.BeginInvoke(OpenFileStream(sourcePathName, True), destinationPathName, restartMarker, _
                True, asyncCallback, stateObject)
        End Function
#End Region

#Region " Upload Methods "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Upload from the input stream to the remote file</summary>
        ''' <param name="sourceData">The stream to upload from</param>
        ''' <param name="destinationPathName">The name of the remote file, or empty string to allow 
        ''' server to uniquely assign this file name</param>
        ''' <returns>The actual remote file name (this is whatever destinationPathName is, unless
        ''' destinationPathName is empty or Nothing, in which case it is a server-assigned unique name)</returns>
        '''-------------------------------------------------------------------------------------------
        Public Function Upload(ByVal sourceData As Stream, ByVal destinationPathName As String) As String
            Dim uploadPathName As String = Nothing
            Try
                TraceEntry(className, "Upload", sourceData, destinationPathName)
                ' The returned name comes from the worker: the destination as given, or the
                ' server's unique name when the destination is empty.
                uploadPathName = Upload(sourceData, destinationPathName, False)
                Return uploadPathName
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                ' Traces the resolved name, which is still Nothing when the upload failed.
                TraceExit(className, "Upload", uploadPathName)
            End Try
        End Function

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Upload from the local file to the remote file</summary>
        ''' <param name="sourcePathName">The name of the local file</param>
        ''' <param name="destinationPathName">The name of the remote file, or empty string to allow 
        ''' server to uniquely assign this file name</param>
        ''' <returns>The actual remote file name (this is whatever destinationPathName is, unless
        ''' destinationPathName is empty or Nothing, in which case it is a server-assigned unique name)</returns>
        '''-------------------------------------------------------------------------------------------
        Public Function Upload(ByVal sourcePathName As String, ByVal destinationPathName As String) As String
            Dim uploadPathName As String = Nothing
            Try
                TraceEntry(className, "Upload", sourcePathName, destinationPathName)
                Using sourceData As Stream = OpenFileStream(sourcePathName, True)
                    ' The worker closes the file, so the Using here only disposes a stream that is
                    ' already closed.
                    uploadPathName = Upload(sourceData, destinationPathName, True)
                End Using
                Return uploadPathName
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Upload", uploadPathName)
            End Try
        End Function

        '''-------------------------------------------------------------------------------------------
        ''' <summary>Upload from the input stream to the remote file</summary>
        ''' <param name="sourceData">The stream to upload from</param>
        ''' <param name="destinationPathName">The name of the remote file</param>
        ''' <param name="autoCloseStream">True to automatically close the input stream, 
        ''' false to keep it open</param>
        ''' <returns>The actual remote file name (this is whatever destinationPathName is, unless
        ''' destinationPathName is empty or Nothing, in which case it is a server-assigned unique name)</returns>
        '''-------------------------------------------------------------------------------------------
        Private Function Upload(ByVal sourceData As Stream, ByVal destinationPathName As String, _
                ByVal autoCloseStream As Boolean) As String
            Try
                ' Sets the TYPE first, so a file uploaded in Ascii mode may have its line endings
                ' converted by the server.
                SetTransferMode()
                ftpClient.FtpCommandConnection.OpenDataConnection(ftpClient.FtpDataConnection, _
                    ftpClient.DataConnectionType)

                ' A non-empty name selects STOR, which creates or replaces that remote file.
                ' Nothing or an empty string selects STOU, which lets the server choose a name
                ' that is not yet in use.
                If destinationPathName IsNot Nothing AndAlso destinationPathName.Length > 0 Then
                    'send store command
                    Dim storeCommand As New Commands.StoreCommand
                    storeCommand.PathName = destinationPathName
                    ftpClient.FtpCommandConnection.Send(storeCommand)

                Else
                    'send store unique command
                    Dim storeUniqueCommand As New Commands.StoreUniqueCommand
                    ' STOU is sent without a path; the name the server chooses comes back in the
                    ' preliminary reply text.
                    ftpClient.FtpCommandConnection.Send(storeUniqueCommand)

                End If

                'Receive reply & prepare data connection if necessary
                Dim reply As Commands.FtpCommandReply
                reply = ftpClient.FtpCommandConnection.Receive()
                If Not reply.IsPositivePreliminaryReply Then
                    Dim message As String = "Failed to upload - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                ' The reply text is searched for the server-chosen name only on the STOU branch,
                ' since with STOR the name is already known.
                If destinationPathName Is Nothing OrElse destinationPathName.Length = 0 Then

                    'find the remote file path name in the reply
                    Dim uploadPathNameRegex As New Regex("(?<=FILE: ).+")
                    ' The pattern captures everything after "FILE: " up to the end of that line;
                    ' for a reply text of "FILE: upload7.tmp" the match is "upload7.tmp". A server
                    ' that phrases the reply differently fails below, before any data is sent.
                    Dim match As Match = uploadPathNameRegex.Match(reply.Text)
                    If Not match.Success Then
                        Dim message As String = "Failed to receive unique remote file name - " & reply.ToString
                        Trace(message)
                        Throw New FtpException(message, reply)
                    End If

                    ' Trim removes a trailing carriage return or spaces left in the captured text,
                    ' since the dot in the pattern matches them.
                    destinationPathName = match.Value.Trim
                End If

                Dim lastDataConnectionException As Exception
                ' The same capture-then-read-reply pattern as Append: a failure while sending data
                ' is held until the server's final reply has been read.
                Try
                    'Accept the incoming data connection
                    ftpClient.FtpDataConnection.Accept()

                    'send data
                    ftpClient.FtpDataConnection.Send(sourceData)

                    'close the data socket to signal end of file
                    ftpClient.FtpDataConnection.Disconnect()
                Catch ex As Exception
                    lastDataConnectionException = ex
                End Try

                'receive reply
                reply = ftpClient.FtpCommandConnection.Receive()
                ' Skips one intermediate reply, so that the completion check sees the server's
                ' final status for the stored file.
                If reply.IsPositiveIntermediateReply Then
                    reply = ftpClient.FtpCommandConnection.Receive()
                End If

                If Not reply.IsPositiveCompletionReply Then
                    Dim message As String = "Failed to upload - " & reply.ToString
                    Trace(message)
                    Throw New FtpException(message, reply)
                End If

                'throw last exception, if any
                If lastDataConnectionException IsNot Nothing Then Throw lastDataConnectionException

                ' The name is returned only after both the reply check and the data-connection
                ' check succeed.
                Return destinationPathName

            Finally
                ftpClient.FtpDataConnection.Disconnect()
                ' Closes the source when the path-based overload or its async form opened it;
                ' otherwise the caller's stream stays open at whatever position the send left.
                If autoCloseStream Then sourceData.Close()
            End Try
        End Function

        ''' <summary>
        ''' Raises UploadCompleted; the handler calls EndUpload with the args' IAsyncResult to
        ''' obtain the remote name.
        ''' </summary>
        Private Sub UploadAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnUploadCompleted(asyncResult)
        End Sub

        Public Function BeginUpload(ByVal sourceData As Stream, ByVal destinationPathName As String) As IAsyncResult
            Return BeginUpload(sourceData, destinationPathName, Nothing)
        End Function

        Public Function BeginUpload(ByVal sourcePathName As String, ByVal destinationPathName As String) As IAsyncResult
            Return BeginUpload(sourcePathName, destinationPathName, Nothing)
        End Function

        Public Function BeginUpload(ByVal sourceData As Stream, ByVal destinationPathName As String, _
            ByVal stateObject As Object) As IAsyncResult
            Return BeginUpload(sourceData, destinationPathName, stateObject, AddressOf UploadAsyncCallback)
        End Function

        Public Function BeginUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal stateObject As Object) As IAsyncResult
            Return BeginUpload(sourcePathName, destinationPathName, stateObject, AddressOf UploadAsyncCallback)
        End Function

        Public Function BeginUpload(ByVal sourceData As Stream, ByVal destinationPathName As String, _
            ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            ' AddressOf Me.Upload binds to the private three-argument Upload, which matches
            ' UploadCallback, so no entry or exit tracing runs on this path.
            Dim callback As New UploadCallback(AddressOf Me.Upload)
            Return callback.BeginInvoke(sourceData, destinationPathName, False, _
                asyncCallback, stateObject)
        End Function

        Public Function BeginUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, _
            ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim callback As New UploadCallback(AddressOf Me.Upload)
            ' Opens the local file before queuing; the worker closes it after the transfer, and
            ' EndUpload returns the remote name.
            Return callback.BeginInvoke(OpenFileStream(sourcePathName, True), destinationPathName, True, _
                asyncCallback, stateObject)
        End Function

#End Region

#Region " EndXXX Methods "
        ''' <summary>
        ''' Every EndXxx casts the IAsyncResult to the remoting AsyncResult to get the delegate that
        ''' started the call. Passing a result from a different BeginXxx method throws
        ''' InvalidCastException.
        ''' </summary>
        Public Sub EndAppend(ByVal asyncResult As IAsyncResult)
            Dim callback As AppendCallback = DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, _
                AppendCallback)
            ' EndInvoke blocks until the worker finishes and rethrows any exception the worker
            ' threw, so this is where asynchronous failures reach the caller.
            callback.EndInvoke(asyncResult)
        End Sub

        Public Sub EndDelete(ByVal asyncResult As IAsyncResult)
            Dim callback As DeleteCallback = DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, _
                DeleteCallback)
            ' Completes a BeginDelete; a failed DELE reply comes back here as the FtpException
            ' thrown by Delete.
            callback.EndInvoke(asyncResult)
        End Sub

        Public Sub EndDownload(ByVal asyncResult As IAsyncResult)
            Dim callback As DownloadCallback = DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, _
                DownloadCallback)
            ' Covers both stream and path forms of BeginDownload, since both used the same
            ' DownloadCallback type.
            callback.EndInvoke(asyncResult)
        End Sub

        Public Function EndGetModificationTime(ByVal asyncResult As IAsyncResult) As Date
            Dim callback As GetModificationTimeCallback = _
                DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, GetModificationTimeCallback)
            ' Returns the parsed Date, or rethrows the parse or reply FtpException from
            ' GetModificationTime.
            Return callback.EndInvoke(asyncResult)
        End Function

        Public Function EndList(ByVal asyncResult As IAsyncResult) As String
            Dim callback As ListCallback = DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, _
                ListCallback)
            ' Returns the full listing text that List read from the data connection.
            Return callback.EndInvoke(asyncResult)
        End Function

        Public Sub EndRename(ByVal asyncResult As IAsyncResult)
            Dim callback As RenameCallback = DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, _
                RenameCallback)
            ' Rethrows a failure from either the RNFR or the RNTO step.
            callback.EndInvoke(asyncResult)
        End Sub

        Public Sub EndRestartDownload(ByVal asyncResult As IAsyncResult)
            Dim callback As RestartDownloadCallback = _
                DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, RestartDownloadCallback)
            ' Blocks until the restarted download ends; the local stream has already been flushed
            ' and, for the path form, closed.
            callback.EndInvoke(asyncResult)
        End Sub

        Public Sub EndRestartUpload(ByVal asyncResult As IAsyncResult)
            Dim callback As RestartUploadCallback = DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, _
                RestartUploadCallback)
            ' Blocks until the restarted upload ends, rethrowing any reply or seek failure.
            callback.EndInvoke(asyncResult)
        End Sub

        Public Function EndUpload(ByVal asyncResult As IAsyncResult) As String
            Dim callback As UploadCallback = DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, _
                    UploadCallback)
            ' Returns the remote name, which for an empty destination is the server-chosen name
            ' from the STOU reply.
            Return callback.EndInvoke(asyncResult)
        End Function
#End Region

#Region " Exists Method "
        '''-------------------------------------------------------------------------------------------
        ''' <summary>Check if the remote file exists</summary>
        ''' <param name="pathName">The name of the remote file</param>
        ''' <returns>True if exists, false otherwise</returns>
        '''-------------------------------------------------------------------------------------------
        Public Function Exists(ByVal pathName As String) As Boolean
            ' Starts as False so that any early failure still reports that the file does not
            ' exist.
            Dim flgExists As Boolean = False
            Try
                Dim directory As String
                Dim directoryListItem As DirectoryListItem

                TraceEntry(className, "Exists", pathName)

                ' Existence is decided from a LIST reply; any error from List, such as the server
                ' rejecting a missing path, lands in the Catch and returns False.
                directory = Me.List(pathName)
                ' An empty or missing listing means the server returned no entry for the path.
                If (directory Is Nothing = False) AndAlso (directory.Length > 0) Then
                    directoryListItem = DirectoryListParser.ParseDirectoryListItem(directory)
                    ' The check needs the parsed entry name to be a suffix of the requested path:
                    ' for "docs/readme.txt" a listed name of "readme.txt" counts as a match. The
                    ' comparison uses String.EndsWith with default culture rules, so a name that
                    ' is only a suffix, such as "me.txt", would also match.
                    If (directoryListItem Is Nothing = False) AndAlso _
                    (pathName.EndsWith(directoryListItem.Name)) Then
                        flgExists = True
                    Else
                        flgExists = False
                    End If
                Else
                    flgExists = False
                End If

                Return flgExists
            Catch ex As Exception
                Trace(ex)
                ' Any exception, including network or parse failures, becomes False rather than
                ' propagating, so a False result does not distinguish a missing file from a failed
                ' query.
                Return False
            Finally
                ' Disconnects even though List has already done so, leaving the data connection
                ' closed before the next operation.
                ftpClient.FtpDataConnection.Disconnect()
                TraceExit(className, "Exists", flgExists)
            End Try
        End Function
#End Region

#End Region

#Region " Methods Supporting File Transfer Operations "
        ''' <summary>
        ''' Returns the file wrapped in a 32 KiB BufferedStream; callers must flush or close it for
        ''' the buffered writes to reach disk.
        ''' </summary>
        Private Function OpenFileStream(ByVal fileName As String, ByVal [readOnly] As Boolean) As System.IO.Stream
            Try
                If [readOnly] = True Then
                    ' File.OpenRead takes read access and allows other readers, and a missing file
                    ' throws FileNotFoundException, which is wrapped below.
                    Return New BufferedStream(System.IO.File.OpenRead(fileName), fileBufferSize)
                Else
                    ' File.OpenWrite creates the file if it is missing and does not truncate an
                    ' existing one. Whole downloads therefore call SetLength(0) themselves, while
                    ' restarts rely on the kept bytes.
                    Return New BufferedStream(System.IO.File.OpenWrite(fileName), fileBufferSize)
                End If
            Catch ex As Exception
                Dim message As String = "Failed to open file " & fileName & " - " & ex.ToString
                Trace(message)
                ' Wraps any open failure in an FtpException that keeps the original as its inner
                ' exception and the file name in its message.
                Throw New FtpException(message, ex)
            End Try
        End Function

        ''' <summary>
        ''' Sets all three file times to one value, so the downloaded copy shows the remote time as
        ''' its creation, write and access time alike.
        ''' </summary>
        Private Sub SetFileTime(ByVal fileName As String, ByVal dateTime As Date)
            Try
                If TraceEnabled = True Then Trace("Setting file time for " & fileName & " to " & dateTime.ToString)
                ' The Date is treated as local time by these File methods, because the listing
                ' time has no time zone attached.
                System.IO.File.SetCreationTime(fileName, dateTime)
                System.IO.File.SetLastWriteTime(fileName, dateTime)
                System.IO.File.SetLastAccessTime(fileName, dateTime)
            Catch ex As Exception
                Dim message As String = "Failed to set time for file " & fileName & " - " & ex.ToString
                Trace(message)
                Throw New FtpException(message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Friend so that other types in the assembly can send the current mode, and it must be
        ''' called before any transfer command whose data depends on the mode.
        ''' </summary>
        Friend Sub SetTransferMode()
            Dim typeCommand As New Commands.TypeCommand

            ' Ascii maps to TYPE A and Binary to TYPE I, the FTP image type that sends bytes
            ' unchanged.
            Select Case _transferMode
                Case TransferMode.Ascii
                    typeCommand.TypeCode = "A"c
                Case TransferMode.Binary
                    typeCommand.TypeCode = "I"c
            End Select
            ' Sent on the command connection before the data connection is opened; the reply is
            ' read straight away so that the next command's reply is not mixed up with it.
            ftpClient.FtpCommandConnection.Send(typeCommand)

            Dim reply As Commands.FtpCommandReply = ftpClient.FtpCommandConnection.Receive()
            ' A server that refuses the type fails the whole transfer here, before any data
            ' connection is opened.
            If Not reply.IsPositiveCompletionReply Then
                Dim message As String = "Set transfer mode failed - " & reply.ToString
                Trace(message)
                Throw New FtpException(message, reply)
            End If
        End Sub

        ''' <summary>
        ''' Chains a LIST-based time lookup and the three-part local time update. Either step's
        ''' FtpException reaches the public Download or RestartDownload caller after the data is
        ''' already saved.
        ''' </summary>
        Private Sub SetLocalFileTimeToRemoteFileTime(ByVal sourcePathName As String, _
            ByVal destinationPathName As String)
            SetFileTime(destinationPathName, GetRemoteFileTime(sourcePathName))
        End Sub
#End Region

#Region " Event Invocation "
        ''' <summary>
        ''' The compiler-generated AppendCompletedEvent field is checked first so that no event args
        ''' are built when nobody is listening.
        ''' </summary>
        Private Sub OnAppendCompleted(ByVal asyncResult As IAsyncResult)
            If AppendCompletedEvent IsNot Nothing Then
                ' When a SynchronizingObject is set, the event is posted to that object's thread
                ' with BeginInvoke and does not wait for handlers. Otherwise handlers run on the
                ' thread-pool thread that ran the append.
                If ftpClient.SynchronizingObject IsNot Nothing Then
                    ' The argument array matches the handler signature (sender, e), and sender is
                    ' this RemoteFile.
                    ftpClient.SynchronizingObject.BeginInvoke(AppendCompletedEvent, New Object() {Me, _
                        New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent AppendCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Passes the data connection's own sender through unchanged, so handlers receive the
        ''' connection object rather than this RemoteFile.
        ''' </summary>
        Private Sub OnDataTransferred(ByVal sender As Object, ByVal e As DataTransferredEventArgs)
            RaiseEvent DataTransferred(sender, e)
        End Sub

        ''' <summary>
        ''' Same dispatch rules as OnAppendCompleted: posted to the SynchronizingObject's thread
        ''' when one is set, otherwise raised on the worker thread.
        ''' </summary>
        Private Sub OnDeleteCompleted(ByVal asyncResult As IAsyncResult)
            If DeleteCompletedEvent IsNot Nothing Then
                If ftpClient.SynchronizingObject IsNot Nothing Then
                    ftpClient.SynchronizingObject.BeginInvoke(DeleteCompletedEvent, New Object() {Me, _
                        New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent DeleteCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

        ''' <summary>
        ''' The args carry the IAsyncResult so that a DownloadCompleted handler can call EndDownload
        ''' to observe success or the exception.
        ''' </summary>
        Private Sub OnDownloadCompleted(ByVal asyncResult As IAsyncResult)
            If DownloadCompletedEvent IsNot Nothing Then
                If ftpClient.SynchronizingObject IsNot Nothing Then
                    ftpClient.SynchronizingObject.BeginInvoke(DownloadCompletedEvent, New Object() {Me, _
                        New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent DownloadCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

        ''' <summary>
        ''' The handler gets the parsed time by passing the args' IAsyncResult to
        ''' EndGetModificationTime.
        ''' </summary>
        Private Sub OnGetModificationTimeCompleted(ByVal asyncResult As IAsyncResult)
            If GetModificationTimeCompletedEvent IsNot Nothing Then
                If ftpClient.SynchronizingObject IsNot Nothing Then
                    ftpClient.SynchronizingObject.BeginInvoke(GetModificationTimeCompletedEvent, New Object() {Me, _
                        New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent GetModificationTimeCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

        ''' <summary>
        ''' A ListCompleted handler gets the listing text by passing the args' IAsyncResult to
        ''' EndList.
        ''' </summary>
        Private Sub OnListCompleted(ByVal asyncResult As IAsyncResult)
            If ListCompletedEvent IsNot Nothing Then
                If ftpClient.SynchronizingObject IsNot Nothing Then
                    ftpClient.SynchronizingObject.BeginInvoke(ListCompletedEvent, New Object() {Me, _
                        New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent ListCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raised once both rename commands have finished or one has failed; EndRename reveals
        ''' which.
        ''' </summary>
        Private Sub OnRenameCompleted(ByVal asyncResult As IAsyncResult)
            If RenameCompletedEvent IsNot Nothing Then
                If ftpClient.SynchronizingObject IsNot Nothing Then
                    ftpClient.SynchronizingObject.BeginInvoke(RenameCompletedEvent, New Object() {Me, _
                        New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent RenameCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Dispatches like the other completion events; it fires only when BeginRestartDownload
        ''' used the default callback.
        ''' </summary>
        Private Sub OnRestartDownloadCompleted(ByVal asyncResult As IAsyncResult)
            If RestartDownloadCompletedEvent IsNot Nothing Then
                If ftpClient.SynchronizingObject IsNot Nothing Then
                    ftpClient.SynchronizingObject.BeginInvoke(RestartDownloadCompletedEvent, New Object() {Me, _
                        New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent RestartDownloadCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Dispatches like the other completion events; it fires only for BeginRestartUpload calls
        ''' without a caller-supplied AsyncCallback.
        ''' </summary>
        Private Sub OnRestartUploadCompleted(ByVal asyncResult As IAsyncResult)
            If RestartUploadCompletedEvent IsNot Nothing Then
                If ftpClient.SynchronizingObject IsNot Nothing Then
                    ftpClient.SynchronizingObject.BeginInvoke(RestartUploadCompletedEvent, New Object() {Me, _
                        New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent RestartUploadCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

        ''' <summary>
        ''' An UploadCompleted handler reads the resolved remote name by passing the args'
        ''' IAsyncResult to EndUpload.
        ''' </summary>
        Private Sub OnUploadCompleted(ByVal asyncResult As IAsyncResult)
            If UploadCompletedEvent IsNot Nothing Then
                If ftpClient.SynchronizingObject IsNot Nothing Then
                    ftpClient.SynchronizingObject.BeginInvoke(UploadCompletedEvent, New Object() {Me, _
                        New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent UploadCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

#End Region

#Region " Properties "
        ''' <summary>
        ''' Setting this sends nothing to the server; the new mode is applied by SetTransferMode
        ''' when the next transfer starts.
        ''' </summary>
        Public Property TransferMode() As TransferMode
            Get
                Return _transferMode
            End Get
            Set(ByVal value As TransferMode)
                ' The new value is stored before tracing, so the trace message reports the mode
                ' that the next transfer will use.
                _transferMode = value
                If TraceEnabled = True Then Trace("Data transfer mode: " & _transferMode.ToString)
            End Set
        End Property

        ''' <summary>
        ''' Affects only the synchronous path-based Download and RestartDownload overloads, which
        ''' each issue an extra LIST to read the time.
        ''' </summary>
        Public Property UseRemoteFileTime() As Boolean
            Get
                Return _useRemoteFileTime
            End Get
            Set(ByVal value As Boolean)
                _useRemoteFileTime = value
            End Set
        End Property
#End Region

    End Class
End Namespace

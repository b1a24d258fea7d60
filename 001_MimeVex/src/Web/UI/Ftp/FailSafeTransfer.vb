Imports System.IO
Imports System.Threading
Imports System.ComponentModel
Imports System.Runtime.Remoting.Messaging
Imports MimeVex.Web.UI.Ftp
Imports MimeVex.Web.UI.Ftp.DirectoryListParser
Imports System.Collections.Generic

Namespace Web.UI.Ftp

''' <summary>
''' Provides failure-resilient (fail-safe) uploads and downloads of files.
''' </summary>
Public Class FailSafeTransfer
#Region "Private Members"

    ''' <summary>
    ''' Download and Upload both use this event and reset it when they start. It is only checked in
    ''' the wait between attempts.
    ''' </summary>
    Private abortEvent As ManualResetEvent = New ManualResetEvent(False)
    Private dataConnectionTypeValue As DataConnectionType = DataConnectionType.Auto
    Private passwordValue As String
    Private portValue As Integer
    ''' <summary>
    ''' Zero (the default) or a negative value means no limit, so retries continue until success or
    ''' Abort.
    ''' </summary>
    Private retryCountValue As Integer
    ''' <summary>
    ''' Default wait between attempts is 10 seconds.
    ''' </summary>
    Private retryIntervalValue As TimeSpan = New TimeSpan(0, 0, 10)
    Private serverAddressValue As String
    ''' <summary>
    ''' When set, completion and error events go through its BeginInvoke instead of being raised on
    ''' the worker thread.
    ''' </summary>
    Private synchronizingObjectValue As ISynchronizeInvoke
    Private transferModeValue As TransferMode = TransferMode.Ascii
    Private userNameValue As String

#End Region

#Region "Public Events"


    Public Event DataTransferred As DataTransferredEventHandler
    Public Event DownloadCompleted As FtpOperationCompletedEventHandler
    Public Event TransferError As FailSafeTransferEventHandler
    Public Event UploadCompleted As FtpOperationCompletedEventHandler

#End Region

#Region "Public Constructors"

    ''' <summary>
    ''' Only stores the settings. No connection is opened until a transfer starts.
    ''' </summary>
    Public Sub New(ByVal serverAddress As String, ByVal port As Integer, ByVal userName As String, ByVal password As String)
        Me.serverAddressValue = serverAddress
        Me.portValue = port
        Me.userNameValue = userName
        Me.passwordValue = password
    End Sub

#End Region

#Region "Synchronous Public Methods"

    ''' <summary>
    ''' Aborts the file transfer.
    ''' </summary>
    Public Sub Abort()
        Ftp.Trace("Aborting transfer.")
        ' Takes effect only during the wait between attempts. An attempt already running continues
        ' until it succeeds or fails.
        abortEvent.Set()
    End Sub

    ''' <summary>
    ''' Begins an asynchronous download.
    ''' </summary>
    ''' <param name="sourcePathName">Remote file to be downloaded.</param>
    ''' <param name="destinationPathName">Local file to be saved.</param>
    ''' <returns><see cref="IAsyncResult" /></returns>
    Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationPathName As String) As IAsyncResult
        Return BeginDownload(sourcePathName, destinationPathName, Nothing)
    End Function

    ''' <summary>
    ''' Begins an asynchronous download.
    ''' </summary>
    ''' <param name="sourcePathName">Remote file to be downloaded.</param>
    ''' <param name="destinationPathName">Local file to be saved.</param>
    ''' <param name="stateObject">User defined state object.</param>
    ''' <returns><see cref="IAsyncResult" /></returns>
    Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, ByVal stateObject As Object) As IAsyncResult
        ' The default callback raises DownloadCompleted. EndDownload must still be called to see
        ' whether the download failed.
        Return BeginDownload(sourcePathName, destinationPathName, stateObject, AddressOf DownloadAsyncCallback)
    End Function

    ''' <summary>
    ''' Begins an asynchronous download.
    ''' </summary>
    ''' <param name="sourcePathName">Remote file to be downloaded.</param>
    ''' <param name="destinationPathName">Local file to be saved.</param>
    ''' <param name="stateObject">User defined state object.</param>
    ''' <param name="asyncCallback">Async callback method.</param>
    ''' <returns><see cref="IAsyncResult" /></returns>
    Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
        ' Runs Download on a thread-pool thread through the delegate's BeginInvoke. Its exceptions
        ' reach the caller only through EndDownload.
        Dim downloadDelegate As New DownloadCallback(AddressOf Download)
        Return downloadDelegate.BeginInvoke(sourcePathName, destinationPathName, asyncCallback, stateObject)
    End Function

    ''' <summary>
    ''' Begins an asynchronous upload.
    ''' </summary>
    ''' <param name="sourcePathName">Local file to be uploaded.</param>
    ''' <param name="destinationPathName">Remote file to be saved.</param>
    ''' <returns><see cref="IAsyncResult" /></returns>
    Public Function BeginUpload(ByVal sourcePathName As String, ByVal destinationPathName As String) As IAsyncResult
        Return BeginUpload(sourcePathName, destinationPathName, Nothing)
    End Function

    ''' <summary>
    ''' Begins an asynchronous upload.
    ''' </summary>
    ''' <param name="sourcePathName">Local file to be uploaded.</param>
    ''' <param name="destinationPathName">Remote file to be saved.</param>
    ''' <param name="stateObject">State object.</param>
    ''' <returns><see cref="IAsyncResult" /></returns>
    Public Function BeginUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, ByVal stateObject As Object) As IAsyncResult
        Return BeginUpload(sourcePathName, destinationPathName, stateObject, AddressOf UploadAsyncCallback)
    End Function

    ''' <summary>
    ''' Begins an asynchronous upload.
    ''' </summary>
    ''' <param name="sourcePathName">Local file to be uploaded.</param>
    ''' <param name="destinationPathName">Remote file to be saved.</param>
    ''' <param name="stateObject">State object.</param>
    ''' <param name="asyncCallback">Async callback method.</param>
    ''' <returns><see cref="IAsyncResult" /></returns>
    Public Function BeginUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
        ' Same pattern as BeginDownload. Upload's exceptions reach the caller only through
        ' EndUpload.
        Dim uploadDelegate As New UploadCallback(AddressOf Upload)
        Return uploadDelegate.BeginInvoke(sourcePathName, destinationPathName, asyncCallback, stateObject)
    End Function

    ''' <summary>
    ''' Downloads a file using the specified transfer mode.
    ''' </summary>
    ''' <param name="sourcePathName">Remote file to be downloaded.</param>
    ''' <param name="destinationPathName">Local file to be saved.</param>
    Public Sub Download(ByVal sourcePathName As String, ByVal destinationPathName As String)
        'initialize the retry attempt counter
        Dim retryAttempt As Integer = 0

        'reset the abort event
        abortEvent.Reset()

        'enter the retry loop
        Do

            'increment the retry attempt
            retryAttempt += 1
            Ftp.Trace("Attempt number " & retryAttempt & " to download " & sourcePathName & " to " & destinationPathName & ".")

            'attempt the download
            Dim lastRestartMarker As Long = 0
            ' Every attempt opens a fresh client and connection. The Using block disposes it on
            ' success and on failure.
            Try

                'create a new FTP client
                Using ftpClient As FtpClient = New FtpClient()

                    'hook events
                    AddHandler ftpClient.FtpDataConnection.DataTransferred, AddressOf OnDataTransferred

                    'set properties
                    ftpClient.SynchronizingObject = Me.synchronizingObjectValue
                    ftpClient.DataConnectionType = Me.dataConnectionTypeValue
                    ftpClient.RemoteFile.TransferMode = Me.transferModeValue

                    'connect to the server
                    ftpClient.Connect(Me.serverAddressValue, Me.portValue, Me.userNameValue, Me.passwordValue)

                    'get the restartMarker
                    lastRestartMarker = GetDownloadRestartMarker(destinationPathName)
                    ' The offset is the current size of the local file, so a retry resumes after
                    ' bytes already written. For example, a 4096-byte partial file resumes at
                    ' 4096. Any existing file at the destination counts as already-downloaded
                    ' data.
                    Ftp.Trace("Restarting download from offset " & lastRestartMarker & ".")

                    'restart the download
                    ftpClient.RemoteFile.RestartDownload(sourcePathName, destinationPathName, lastRestartMarker)

                    Ftp.Trace("Successfully downloaded " & sourcePathName & " to " & destinationPathName & ".")
                    ' Success is the only way to leave without an exception.
                    Return
                End Using

                'catch an exception and trace the error
            Catch ex As Exception
                Ftp.Trace("Download attempt failed - " & ex.ToString())
                ' Raised for every failed attempt, including the one that hits the retry limit.
                OnTransferError(retryAttempt, lastRestartMarker, ex)
            End Try

            Ftp.Trace("Waiting " & retryIntervalValue.ToString() & " before retrying.")

            ' With RetryCount 3, the third failed attempt throws. With 0, the loop ends only on
            ' success or Abort.
            If retryAttempt >= Me.retryCountValue AndAlso Me.retryCountValue > 0 Then
                Dim message As String = "Download has failed and retry limit has been reached."
                Ftp.Trace(message)
                Throw New FtpException(message)
            End If

        Loop While Not abortEvent.WaitOne(retryIntervalValue, False)

        'we got here so the user wishes to abort the transfer
        Dim abortMessage As String = "Download has been aborted."
        Ftp.Trace(abortMessage)
        ' Reached only when Abort is set during a wait. Both abort and limit end in FtpException,
        ' which EndDownload rethrows.
        Throw New FtpException(abortMessage)
    End Sub

    ''' <summary>
    ''' Downloads async calls the OnDownloadCompleted()
    ''' </summary>
    ''' <param name="asyncResult"><see cref="IAsyncResult" /></param>
    Private Sub DownloadAsyncCallback(ByVal asyncResult As IAsyncResult)
        OnDownloadCompleted(asyncResult)
    End Sub

    ''' <summary>
    ''' Ends an asynchronous download.
    ''' </summary>
    ''' <param name="asyncResult"><see cref="IAsyncResult" /></param>
    Public Sub EndDownload(ByVal asyncResult As IAsyncResult)
        ' asyncResult must come from BeginDownload, or the casts throw. EndInvoke rethrows any
        ' exception raised by Download.
        Dim result As AsyncResult = CType(asyncResult, AsyncResult)
        Dim ftpDelegate As DownloadCallback = CType(result.AsyncDelegate, DownloadCallback)
        ftpDelegate.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Ends an asynchronous upload.
    ''' </summary>
    ''' <param name="asyncResult"><see cref="IAsyncResult" /></param>
    Public Sub EndUpload(ByVal asyncResult As IAsyncResult)
        ' asyncResult must come from BeginUpload, or the casts throw. EndInvoke rethrows any
        ' exception raised by Upload.
        Dim result As AsyncResult = CType(asyncResult, AsyncResult)
        Dim ftpDelegate As UploadCallback = CType(result.AsyncDelegate, UploadCallback)
        ftpDelegate.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Gets the download restartMarker used to resume an interrupted download.
    ''' </summary>
    ''' <param name="fileName">The name of the destination file used to calculate the restart offset.</param>
    ''' <returns>File size.</returns>
    Private Function GetDownloadRestartMarker(ByVal fileName As String) As Long
        ' With no local file the offset is 0, so the download starts from the beginning.
        If (Not File.Exists(fileName)) Then
            Return 0
        End If
        Dim fileInfo As FileInfo = New FileInfo(fileName)
        Return fileInfo.Length
    End Function

    ''' <summary>
    ''' Gets the upload restartMarker used to resume an interrupted upload.
    ''' </summary>
    ''' <param name="ftpClient">The ftp client.</param>
    ''' <param name="fileName">The name of the destination file used to calculate the restart offset.</param>
    ''' <returns>File size.</returns>
    Private Function GetUploadRestartMarker(ByVal ftpClient As FtpClient, ByVal fileName As String) As Long
        ' The remote size is parsed from one directory-listing line for the file. A missing remote
        ' file gives 0, so the upload starts from the beginning.
        If (Not ftpClient.RemoteFile.Exists(fileName)) Then
            Return 0
        End If
        ' Parse the directory listing result.
        Dim item As DirectoryListItem = ParseDirectoryListItem(ftpClient.RemoteFile.List(fileName))
        Return item.Size
    End Function

    ''' <summary>
    ''' Raises the DataTransferred event.
    ''' </summary>
    ''' <param name="sender">Sender <see cref="object" /></param>
    ''' <param name="e">EventArgs</param>
    Private Sub OnDataTransferred(ByVal sender As Object, ByVal e As DataTransferredEventArgs)
        ' The sender is passed on unchanged from the data connection's event.
        RaiseEvent DataTransferred(sender, e)
    End Sub

    ''' <summary>
    ''' Handles the download completed asynchronous event.
    ''' </summary>
    ''' <param name="asyncResult"><see cref="IAsyncResult" /></param>
    Private Sub OnDownloadCompleted(ByVal asyncResult As IAsyncResult)
        ' Nothing happens when there are no subscribers. With a synchronizing object, the call is
        ' queued and does not wait for the handler.
        If DownloadCompletedEvent IsNot Nothing Then
            If Me.synchronizingObjectValue IsNot Nothing Then
                synchronizingObjectValue.BeginInvoke(DownloadCompletedEvent, New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)})
            Else
                RaiseEvent DownloadCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles transfer errors.
    ''' </summary>
    ''' <param name="retryNumber">Retry number.</param>
    ''' <param name="restartMarker">Restart marker.</param>
    ''' <param name="exception"><see cref="Exception" /></param>
    Private Sub OnTransferError(ByVal retryNumber As Integer, ByVal restartMarker As Long, ByVal exception As Exception)
        ' With a synchronizing object, the handler runs queued, and may run after the next attempt
        ' has already started.
        If TransferErrorEvent IsNot Nothing Then
            If synchronizingObjectValue IsNot Nothing Then
                ' Handle the event via an ISynchronizeInvoke.BeginInvoke().
                synchronizingObjectValue.BeginInvoke(TransferErrorEvent, New Object() {Me, New FailSafeTransferEventArgs(retryNumber, restartMarker, exception)})

            Else
                ' Handle the event directly.
                RaiseEvent TransferError(Me, New FailSafeTransferEventArgs(retryNumber, restartMarker, exception))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the upload completed asynchronous event.
    ''' </summary>
    ''' <param name="asyncResult"><see cref="IAsyncResult" /></param>
    Private Sub OnUploadCompleted(ByVal asyncResult As IAsyncResult)
        ' Same rules as OnDownloadCompleted, applied to UploadCompleted.
        If UploadCompletedEvent IsNot Nothing Then
            If Me.synchronizingObjectValue IsNot Nothing Then
                synchronizingObjectValue.BeginInvoke(UploadCompletedEvent, New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)})
            Else
                RaiseEvent UploadCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uploads a file using the instance persistence settings value and 
    ''' automatically retries if the server connection is lost.
    ''' </summary>
    ''' <param name="sourcePathName">A string that contains a DOS style path that indicates the local file to be uploaded.</param>
    ''' <param name="destinationPathName">A string that contains a DOS style path that indicates the remote file to be replaced.</param>
    Public Sub Upload(ByVal sourcePathName As String, ByVal destinationPathName As String)
        'initialize the attempt counter
        Dim retryAttempt As Integer = 0

        'reset the abort event
        abortEvent.Reset()

        'enter the retry loop
        Do
            'increment the retry attempt
            retryAttempt += 1
            Ftp.Trace("Attempt number " & retryAttempt & " to upload " & sourcePathName & " to " & destinationPathName & ".")

            'initialize the restart marker
            Dim lastRestartMarker As Long = 0

            'this try block handles retrying when a transfer is aborted
            Try

                'create an FTP client
                Using ftpClient As New FtpClient()

                    'hook events
                    AddHandler ftpClient.FtpDataConnection.DataTransferred, AddressOf OnDataTransferred

                    'set properties
                    ftpClient.SynchronizingObject = Me.synchronizingObjectValue
                    ftpClient.DataConnectionType = Me.dataConnectionTypeValue
                    ftpClient.RemoteFile.TransferMode = Me.transferModeValue

                    'connect to the server
                    ftpClient.Connect(Me.serverAddressValue, Me.portValue, Me.userNameValue, Me.passwordValue)

                    'get the restartMarker
                    lastRestartMarker = GetUploadRestartMarker(ftpClient, destinationPathName)
                    ' The offset is the size the server reports for the destination, so data
                    ' already stored remotely is not sent again.
                    Ftp.Trace("Restarting upload from offset " & lastRestartMarker & ".")

                    'restart the upload
                    ftpClient.RemoteFile.RestartUpload(sourcePathName, destinationPathName, lastRestartMarker)

                    'if we get here the upload was successful
                    Ftp.Trace("Successfully uploaded " & sourcePathName & " to " & destinationPathName & ".")
                    ' Success is the only way to leave without an exception.
                    Return
                End Using

                'trace and log any errors that occur
            Catch ex As Exception
                Ftp.Trace("Upload attempt failed - " & ex.ToString())
                ' Raised for every failed attempt, including the one that hits the retry limit.
                OnTransferError(retryAttempt, lastRestartMarker, ex)
            End Try

            'if we get here we need to retry because a transfer has failed
            If retryAttempt >= Me.retryCountValue AndAlso Me.retryCountValue > 0 Then
                ' Same limit rule as Download: a positive RetryCount caps the number of attempts.
                Dim message As String = "Upload has failed and retry limit has been reached."
                Ftp.Trace(message)
                Throw New FtpException(message)
            End If

            Ftp.Trace("Waiting " & retryIntervalValue.ToString() & " before retrying.")

            'continue the retry loop until the user aborts the transfer
        Loop While Not abortEvent.WaitOne(retryIntervalValue, False)

        ' Reached only when Abort is set during a wait between attempts.
        Dim abortMessage As String = "Upload has been aborted."
        Ftp.Trace(abortMessage)
        Throw New FtpException(abortMessage)
    End Sub

    ''' <summary>
    ''' Handles the asynchronous callback by calling the OnUploadCompleted().
    ''' </summary>
    ''' <param name="asyncResult"><see cref="IAsyncResult" /></param>
    Private Sub UploadAsyncCallback(ByVal asyncResult As IAsyncResult)
        OnUploadCompleted(asyncResult)
    End Sub

#End Region

#Region "Public Properties"

    Public Property DataConnectionType() As DataConnectionType
        Get
            Return dataConnectionTypeValue
        End Get
        Set(value As DataConnectionType)
            dataConnectionTypeValue = value
        End Set
    End Property

    ''' <summary>
    ''' Zero or less means retries are unlimited.
    ''' </summary>
    Public Property RetryCount() As Integer
        Get
            Return retryCountValue
        End Get
        Set(value As Integer)
            retryCountValue = value
        End Set
    End Property

    ''' <summary>
    ''' Used as the WaitOne timeout, so a new value applies from the next wait.
    ''' </summary>
    Public Property RetryInterval() As TimeSpan
        Get
            Return retryIntervalValue
        End Get
        Set(value As TimeSpan)
            retryIntervalValue = value
        End Set
    End Property

    ''' <summary>
    ''' Also assigned to each new FtpClient, so it governs that client's events too.
    ''' </summary>
    Public Property SynchronizingObject() As ISynchronizeInvoke
        Get
            Return synchronizingObjectValue
        End Get
        Set(value As ISynchronizeInvoke)
            synchronizingObjectValue = value
        End Set
    End Property

    ''' <summary>
    ''' Default is Ascii, in which FTP may convert line endings. Choose a binary mode for byte-exact
    ''' files.
    ''' </summary>
    Public Property TransferMode() As TransferMode
        Get
            Return transferModeValue
        End Get
        Set(value As TransferMode)
            transferModeValue = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Signatures match Download and Upload so BeginInvoke and EndInvoke can wrap them.
    ''' </summary>
    Private Delegate Sub DownloadCallback(ByVal sourcePathName As String, ByVal destinationPathName As String)
    Private Delegate Sub UploadCallback(ByVal sourcePathName As String, ByVal destinationPathName As String)

End Class

''' <summary>
''' EventArgs for the DataTransferred event.
''' </summary>

Public Class DataTransferredEventArgs
    Inherits EventArgs

#Region "Private Members"

    Private bytesTransferredValue As Long

#End Region

#Region "Friend Constructor"

    Friend Sub New(ByVal bytesTransferred As Long)
        Me.bytesTransferredValue = bytesTransferred
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property BytesTransferred() As Long
        Get
            Return bytesTransferredValue
        End Get
    End Property

#End Region

End Class

End Namespace

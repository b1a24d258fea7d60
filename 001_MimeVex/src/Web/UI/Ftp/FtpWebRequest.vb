Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Net
Imports System.Runtime.Remoting.Messaging
Imports MimeVex.Web.UI.Ftp
Imports MimeVex.Web.UI.Ftp.Commands

Namespace Web.UI.Ftp
''' <summary>
''' Provides the ability to upload and download files using
''' the File Transfer Protocol (FTP).
''' </summary>
Public Class FtpWebRequest
	Inherits WebRequest

    Private Const defaultPassword As String = "password"
    ''' <summary>
    ''' Milliseconds. Connect copies this value to the command and data send and receive timeouts.
    ''' </summary>
    Private Const defaultTimeout As Integer = 60000 ' default 1 minute
    ''' <summary>
    ''' Used when no credentials are set, or when the credential's user name is Nothing.
    ''' </summary>
    Private Const defaultUserName As String = "anonymous"

    Public Const imageContentType As String = "image"
    Public Const retrieveCommandType As String = "RETR"
    Public Const storeCommandType As String = "STOR"
    Public Const textContentType As String = "text"

	Private m_contentType As String = imageContentType
	Private m_credentials As ICredentials
	Private m_ftpClient As FtpClient
    Private m_method As String = retrieveCommandType
    Private m_timeout As Integer = defaultTimeout
    Private uri As Uri

    ''' <summary>
    ''' Initializes the request used to upload or download files.
    ''' </summary>
    Friend Sub New(ByVal uri As Uri)
		If uri.Scheme <> "ftp" Then
			Dim message As String = "The URI " & uri.ToString() & " isn't a valid FTP URI."
			Ftp.Trace(message)
			Throw New FtpException(message)
		End If
		Me.uri = uri
    End Sub

    ''' <summary>
    ''' Begins to asynchronously access the request stream.
    ''' </summary>
    Public Overrides Function BeginGetRequestStream(ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
		' BeginInvoke runs GetRequestStream on a thread-pool thread. EndGetRequestStream gets this
		' delegate back from the returned result, so only results from this method may be passed
		' there.
		Dim del As New GetRequestStreamCallback(AddressOf GetRequestStream)
		Return del.BeginInvoke(callback, state)
    End Function

    ''' <summary>
    ''' Begins to asynchronously get the response of an FTP request.
    ''' </summary>
    Public Overrides Function BeginGetResponse(ByVal callback As AsyncCallback, ByVal state As Object) As IAsyncResult
		Dim del As New GetResponseCallback(AddressOf GetResponse)
		Return del.BeginInvoke(callback, state)
    End Function

    ''' <summary>
    ''' Completes the data transfer by sending the transfer command and closing the sockets.
    ''' </summary>
    Private Sub CompleteUpload()
        ' The order matters. The server sends the final transfer reply only after the data
        ' connection closes, so the data side is disconnected before Receive.
        Try
            ' disconnect the data connection
            Dim savedException As Exception = Nothing
            ' A failed data disconnect is held back so the server reply is still read. A negative
            ' reply takes precedence over this saved exception.
            Try
                m_ftpClient.FtpDataConnection.Disconnect()
            Catch ex As Exception
                savedException = ex
            End Try
            ' receive a response from the server
            Dim reply As FtpCommandReply = m_ftpClient.FtpCommandConnection.Receive()
            If Not reply.IsPositiveCompletionReply() Then
				Dim message As String = "Failed to upload - " & reply.ToString()
				Ftp.Trace(message)
                Throw New FtpException(message, reply)
            End If
            ' This is reached only after a positive completion reply, so a data-side failure still
            ' surfaces even when the server reports success.
            If savedException IsNot Nothing Then
                Throw savedException
            End If
        Finally
            ' This runs on every path, so the client is disconnected even when the reply or the
            ' data disconnect fails.
            m_ftpClient.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Connects to the FTP server and 
    ''' logs into the server.
    ''' </summary>
    Private Sub Connect()
		' connect to the server
		m_ftpClient = New FtpClient()
		Dim userName As String = Nothing
		Dim password As String = Nothing
		' If a credential has a Nothing user name or password, only that part falls back to the
		' anonymous default. An empty string is kept as given.
		If m_credentials IsNot Nothing Then
			' use login name/password from request
			Dim networkCredential As NetworkCredential = m_credentials.GetCredential(uri, Nothing)
			userName = networkCredential.UserName
			password = networkCredential.Password
		End If
		If userName Is Nothing Then
			userName = defaultUserName
		End If
		If password Is Nothing Then
			password = defaultPassword
		End If
        ' set the timeouts on the command and data connections
        m_ftpClient.CommandSendTimeout = m_timeout
        ' All four timeouts take the same value, in milliseconds. Changing Timeout after
        ' connecting does not affect this client.
        m_ftpClient.CommandReceiveTimeout = m_timeout
        m_ftpClient.DataSendTimeout = m_timeout
        m_ftpClient.DataReceiveTimeout = m_timeout
        ' connect to server and log in
        m_ftpClient.Connect(uri.Host, uri.Port, userName, password)
    End Sub

    ''' <summary>
    ''' Delegate callback for the GetRequestStream method.
    ''' </summary>
    Private Delegate Function GetRequestStreamCallback() As Stream

    ''' <summary>
    ''' Delegate callback for the GetResponse method.
    ''' </summary>
    Private Delegate Function GetResponseCallback() As WebResponse
	
    ''' <summary>
    ''' Ends a pending asynchronous access to the request's stream.
    ''' </summary>
    Public Overrides Function EndGetRequestStream(ByVal asyncResult As IAsyncResult) As Stream
		Dim ar As AsyncResult = DirectCast(asyncResult, AsyncResult)
		Dim del As GetRequestStreamCallback = DirectCast(ar.AsyncDelegate, GetRequestStreamCallback)
		Return del.EndInvoke(asyncResult)
    End Function

    ''' <summary>
    ''' Returns the stream to use to upload a file.
    ''' </summary>
    Public Overrides Function GetRequestStream() As Stream
		Try
			' The Method setter allows only RETR or STOR, so exactly one branch runs. Downloads
			' also read from this stream. Call this before GetResponse, which uses the client
			' created here.
			If m_method = storeCommandType Then
				InitiateUpload()
			ElseIf m_method = retrieveCommandType Then
				InitiateDownload()
			End If
			Return m_ftpClient.FtpDataConnection.Stream
		Catch ex As Exception
			' Every failure, FtpException included, surfaces as a WebException with the original
			' as InnerException.
			Throw New WebException(ex.Message, ex)
		End Try
    End Function

    ''' <summary>
    ''' Ends a pending asynchronous request for a Web response and returns the response.
    ''' </summary>
    Public Overrides Function EndGetResponse(ByVal asyncResult As IAsyncResult) As WebResponse
		Dim ar As AsyncResult = DirectCast(asyncResult, AsyncResult)
		Dim del As GetResponseCallback = DirectCast(ar.AsyncDelegate, GetResponseCallback)
		Return del.EndInvoke(asyncResult)
    End Function

    ''' <summary>
    ''' Returns the response from an FTP request and
    ''' completes the data transfer.
    ''' </summary>
    Public Overrides Function GetResponse() As WebResponse
		Try
			' Only uploads are finished here. For RETR the response is built without touching the
			' connection.
			If m_method = storeCommandType Then
				CompleteUpload()
			End If
			Return New FtpWebResponse(Me)
		Catch ex As Exception
			Throw New WebException(ex.Message, ex)
		End Try
    End Function

    ''' <summary>
    ''' Connects and starts the download of a file.
    ''' </summary>
    Private Sub InitiateDownload()
    	' connect to the remote host
    	Connect()
        ' set the remote file's transfer mode
        If m_contentType = textContentType Then
            ' Only the exact, case-sensitive "text" selects ASCII. Nothing, "image" or any other
            ' value gives binary.
            m_ftpClient.RemoteFile.TransferMode = TransferMode.Ascii
        Else
            m_ftpClient.RemoteFile.TransferMode = TransferMode.Binary
        End If
        m_ftpClient.RemoteFile.SetTransferMode()
        ' initialize the data connection
		m_ftpClient.FtpCommandConnection.OpenDataConnection(m_ftpClient.FtpDataConnection, m_ftpClient.DataConnectionType)
		' send the download command to the server
		Dim command As RetrieveCommand = New RetrieveCommand()
        command.PathName = System.Uri.UnescapeDataString(uri.AbsolutePath)
		m_ftpClient.FtpCommandConnection.Send(command)
		' receive a response from the server
        Dim reply As FtpCommandReply = m_ftpClient.FtpCommandConnection.Receive()
        ' Only a 1xx reply means the transfer is starting, and the data connection is accepted
        ' only after it. A 2xx or error reply here counts as failure.
        If Not reply.IsPositivePreliminaryReply() Then
			Dim message As String = "Failed to download - " & reply.ToString()
			Ftp.Trace(message)
			m_ftpClient.Disconnect()
			Throw New FtpException(message, reply)
		End If
		' accept the data connection
		m_ftpClient.FtpDataConnection.Accept()
    End Sub

    ''' <summary>
    ''' Connects and starts the upload of a file.
    ''' </summary>
    Private Sub InitiateUpload()
    	' connect to the remote host
    	Connect()
        ' set the remote file's transfer mode
        If m_contentType = textContentType Then
            m_ftpClient.RemoteFile.TransferMode = TransferMode.Ascii
        Else
            m_ftpClient.RemoteFile.TransferMode = TransferMode.Binary
        End If
        m_ftpClient.RemoteFile.SetTransferMode()
        ' initialize the data connection
		m_ftpClient.FtpCommandConnection.OpenDataConnection(m_ftpClient.FtpDataConnection, m_ftpClient.DataConnectionType)
		' send the upload command to the server
        Dim pathName As String = System.Uri.UnescapeDataString(uri.AbsolutePath)
        ' STOU lets the server pick the file name. It is sent only when the URI gives no path.
        If pathName IsNot Nothing AndAlso pathName.Length > 0 AndAlso pathName <> "/" Then
            Dim store As StoreCommand = New StoreCommand()
            store.PathName = pathName
            m_ftpClient.FtpCommandConnection.Send(store)
        Else
            Dim storeUnique As StoreUniqueCommand = New StoreUniqueCommand()
            m_ftpClient.FtpCommandConnection.Send(storeUnique)
        End If
		' receive a response from the server
        Dim reply As FtpCommandReply = m_ftpClient.FtpCommandConnection.Receive()
        If Not reply.IsPositivePreliminaryReply() Then
			Dim message As String = "Failed to upload - " & reply.ToString()
			Ftp.Trace(message)
			m_ftpClient.Disconnect()
            Throw New FtpException(message, reply)
        End If
        ' accept the data connection
        m_ftpClient.FtpDataConnection.Accept()
    End Sub

    ''' <summary>
    ''' Gets or sets the type of data to be sent over the data connection.
    ''' </summary>
    Public Overrides Property ContentType() As String
    	Get
    		Return m_contentType
    	End Get
    	Set(ByVal value As String)
    		m_contentType = value
    	End Set
    End Property

    ''' <summary>
    ''' Gets or sets network credentials.
    ''' </summary>
    Public Overrides Property Credentials() As ICredentials
		Get
			Return m_credentials
		End Get
		Set(ByVal value As ICredentials)
			m_credentials = value
		End Set
	End Property

	''' <summary>
	''' Gets the FTP client.
	''' </summary>
	Friend ReadOnly Property FtpClient() As FtpClient
		Get
			' This is Nothing until GetRequestStream has connected.
			Return m_ftpClient
		End Get
	End Property

    ''' <summary>
    ''' Gets or sets the FTP command to send to the server.
    ''' </summary>
    Public Overrides Property Method() As String
    	Get
    		Return m_method
    	End Get
    	Set(ByVal value As String)
            ' The check is case-sensitive, so "retr" is rejected. An invalid value throws
            ' FtpException and leaves the previous method in place.
            If value <> retrieveCommandType AndAlso value <> storeCommandType Then
				Dim message As String = "The method name " & value & " is invalid."
				Ftp.Trace(message)
				Throw New FtpException(message)
			End If
			m_method = value
    	End Set
    End Property

    ''' <summary>
    ''' Gets the URI that identifies the Internet resource associated with this request.
    ''' </summary>
    Public Overrides ReadOnly Property RequestUri() As Uri
    	Get
    		Return uri
    	End Get
    End Property

    ''' <summary>
    ''' Gets or sets the length of time until a synchronous request 
    ''' before timing out.
    ''' </summary>
    ''' <value>
    ''' The length of time, in milliseconds, before the request times out.
    ''' </value>
    ''' <remarks>
    ''' The default value is 60 seconds.
    ''' </remarks>
    Public Overrides Property Timeout() As Integer
		Get
			Return m_timeout
		End Get
		Set(ByVal value As Integer)
			' The value is not validated. It is read only when Connect runs, so a change after
			' GetRequestStream has no effect on that transfer.
			m_timeout = value
		End Set
	End Property

	
End Class  ' FtpWebRequest
End Namespace

Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Threading
Imports System.ComponentModel

Namespace Web.UI.Ftp

	''' <summary>
	''' Represents a data connection via which data and directory listings are transferred 
	''' </summary>
	Public Class FtpDataConnection
		Implements System.IDisposable

		''' <summary>
		''' Accept checks for a pending connection at this interval until the wait exceeds the
		''' receive timeout. With the 60000 ms default, that is at most 121 sleeps, about 60.5 s.
		''' </summary>
		Private Const acceptPendingCheckInterval As Integer = 500 ' milliseconds
		Private Const defaultReceiveTimeout As Integer = 60000 ' milliseconds
		Private Const defaultSendTimeout As Integer = 60000 ' milliseconds
		Private Const receiveBufferSize As Integer = 32768 ' bytes
		Private Const sendBufferSize As Integer = 32768 ' bytes

		Private _receiveTimeout As Integer
		Private _sendTimeout As Integer
		Private _synchronizingObject As ISynchronizeInvoke
		''' <summary>
		''' Set after Accept or Connect; Connected and Stream depend on it.
		''' </summary>
		Private tcpClient As TcpClient
		''' <summary>
		''' Set only between Listen and Accept; AcceptRequired depends on it.
		''' </summary>
		Private tcpListener As TcpListener

		' This event is raised when data is sent or received
		Public Event DataTransferred As DataTransferredEventHandler

		''' <summary>
		''' Creates a new <see cref="FtpDataConnection"></see>.
		''' </summary>
		Public Sub New()

			' The timeouts are copied onto the socket only in Accept or Connect, so later changes
			' apply to the next connection.
			Me._sendTimeout = defaultSendTimeout
			Me._receiveTimeout = defaultReceiveTimeout

			Ftp.ShowNagDialog()

		End Sub

		''' <summary>
		''' Accepts an incoming data connection.
		''' </summary>
		Public Overloads Sub Accept()

			' With no listener, Accept does nothing and raises no error.
			If Me.tcpListener Is Nothing Then Exit Sub

			Try

				Try

					' Accept connection

					If Ftp.TraceEnabled Then

						Ftp.Trace("Accepting connection to data port " & Me.tcpListener.LocalEndpoint.ToString())
						Ftp.Trace("Data connection send timeout:  " & Me._sendTimeout & " ms")
						Ftp.Trace("Data connection receive timeout:  " & Me._receiveTimeout & " ms")

					End If

					' Pending is polled instead of blocking in AcceptTcpClient, so the wait is
					' bounded by the receive timeout.
					Dim waitTime As Integer = 0

					' Wait for accept to be pending up to receive timeout value

					Do

						If Me.tcpListener.Pending() Then

							Exit Do

						Else

							Thread.Sleep(acceptPendingCheckInterval)
							waitTime += acceptPendingCheckInterval

						End If

					Loop Until waitTime > Me._receiveTimeout

					' The loop can end on timeout, so one last check decides between accepting and
					' failing.
					If Not Me.tcpListener.Pending() Then

						Dim errorMessage As String = "Timed out after " & Me._receiveTimeout & " ms awaiting incoming data connection"

						Ftp.Trace(errorMessage)
						Throw New FtpException(errorMessage)

					End If

					Me.tcpClient = Me.tcpListener.AcceptTcpClient()
					Me.tcpClient.SendTimeout = Me._sendTimeout
					Me.tcpClient.ReceiveTimeout = Me._receiveTimeout
					Me.tcpClient.SendBufferSize = FtpDataConnection.sendBufferSize
					Me.tcpClient.ReceiveBufferSize = FtpDataConnection.receiveBufferSize
					' Linger time is in seconds through integer division: 60000 ms gives 60 s, and
					' a send timeout below 1000 ms gives 0.
					Me.tcpClient.LingerState = New LingerOption(True, Me._sendTimeout \ 1000)

					If Ftp.TraceEnabled Then Ftp.Trace("Accepted connection to data port " & Me.tcpListener.LocalEndpoint.ToString())

				Catch ex As Exception

					Dim errorMessage As String = "Accepting connection to data port failed - " & ex.ToString()

					Ftp.Trace(errorMessage)

					If TypeOf ex Is SocketException Then
						Dim socketException As SocketException = CType(ex, SocketException)
						Ftp.Trace("Socket error code - " & socketException.ErrorCode)
					End If
					' After a failed accept, Connected reads False.
					Me.tcpClient = Nothing

					Throw New FtpException(errorMessage, ex)

				End Try

			Finally

				' The listener is stopped and cleared after one attempt, whether it succeeds or
				' fails. Another accept needs a new Listen.
				If Me.tcpListener IsNot Nothing Then
					Me.tcpListener.Stop()
					Me.tcpListener = Nothing
				End If

			End Try

		End Sub

		''' <summary>
		''' Connects to the specified address and port.
		''' </summary>
		''' <param name="dataPort">
		''' The data port to which to connect.
		''' </param>
		Public Overloads Sub Connect(ByVal dataPort As IPEndPoint)
			Connect(dataPort, Nothing)
		End Sub

		''' <summary>
		''' Connects to the specified address and port using the specified proxy
		''' </summary>
		''' <param name="dataPort">
		''' The data port to which to connect.
		''' </param>
		''' <param name="proxySettings">
		''' The proxy settings to use, or nothing if no proxy server is to be used.
		''' </param>
		Public Overloads Sub Connect(ByVal dataPort As IPEndPoint, ByVal proxySettings As MimeVex.Web.UI.Ftp.Proxy.ProxySettings)

			Try

				' Any earlier connection or listener is closed before the new connection is made.
				Me.Disconnect()

				' Connect to FTP server's data port

				If Ftp.TraceEnabled Then

					Ftp.Trace("Connecting to data port " & dataPort.ToString())
					Ftp.Trace("Data connection send timeout:  " & Me._sendTimeout & " ms")
					Ftp.Trace("Data connection receive timeout:  " & Me._receiveTimeout & " ms")

				End If

				' The proxy is used only when settings are given and the type is not None.
				If proxySettings IsNot Nothing AndAlso proxySettings.ProxyType <> Global.MimeVex.Web.UI.Ftp.Proxy.ProxyType.None Then

					Dim proxyClient As Proxy.IProxyClient = Proxy.ProxyClientFactory.CreateProxyClient(proxySettings)

					' Set the send and receive timeout values on the proxy client only; 
					' it will propagate the settings to the underlying TCP client object used internally
					proxyClient.SendTimeout = Me._sendTimeout
					proxyClient.ReceiveTimeout = Me._receiveTimeout

					Me.tcpClient = proxyClient.Connect(dataPort.Address.ToString(), dataPort.Port, proxySettings.UserName, proxySettings.Password)

				Else

					Me.tcpClient = New TcpClient()
					Me.tcpClient.Connect(dataPort)

				End If


				' Set the send and receive timeout values
				Me.tcpClient.SendTimeout = Me._sendTimeout
				Me.tcpClient.ReceiveTimeout = Me._receiveTimeout
				' These sizes also set the chunk size used by Receive and Send.
				Me.tcpClient.SendBufferSize = FtpDataConnection.sendBufferSize
				Me.tcpClient.ReceiveBufferSize = FtpDataConnection.receiveBufferSize
				Me.tcpClient.LingerState = New LingerOption(True, Me._sendTimeout \ 1000)

				Ftp.Trace("Connected to data port " & dataPort.ToString())

			Catch ex As Exception

				Dim errorMessage As String = "Connecting to data port failed - " & ex.ToString()

				Ftp.Trace(errorMessage)

				If TypeOf ex Is SocketException Then
					Dim socketException As SocketException = CType(ex, SocketException)
					Ftp.Trace("Socket error code - " & socketException.ErrorCode)
				End If
				If Me.tcpClient IsNot Nothing Then Me.tcpClient.Close()
				Me.tcpClient = Nothing

				Throw New FtpException(errorMessage, ex)

			End Try

		End Sub

		''' <summary>
		''' Closes both the data connection and listener.
		''' </summary>
		Public Overloads Sub Disconnect()
			' Does nothing when nothing is open, so repeated calls are harmless. Each close step
			' has its own Try so one failure does not skip the rest; errors are only traced.
			If Me.tcpListener IsNot Nothing OrElse Me.tcpClient IsNot Nothing Then

				Ftp.Trace("Disconnecting from data port")

				Try
					If Me.tcpListener IsNot Nothing Then Me.tcpListener.Stop()
				Catch ex As Exception
					Ftp.Trace("Error disconnecting from data port - " & ex.ToString())
				End Try

				Try
					If Me.tcpClient IsNot Nothing AndAlso Me.tcpClient.GetStream() IsNot Nothing Then Me.tcpClient.GetStream().Close()
				Catch ex As Exception
					Ftp.Trace("Error disconnecting from data port - " & ex.ToString())
				End Try

				Try
					If Me.tcpClient IsNot Nothing Then Me.tcpClient.Close()
				Catch ex As Exception
					Ftp.Trace("Error disconnecting from data port - " & ex.ToString())
				End Try

				Me.tcpListener = Nothing
				Me.tcpClient = Nothing

				Ftp.Trace("Disconnected from data port")

			End If

		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose

			' After Dispose, the object can still be reused through Listen or Connect, since
			' Disconnect only clears the fields.
			Disconnect()

		End Sub

		''' <summary>
		''' Listen for an incoming data connection on the specified address and port.
		''' </summary>
		''' <param name="localEndPoint">
		''' The local address and port on which to listen for incoming data connections.
		''' </param>
		''' <returns>
		''' The final local end point.
		''' </returns>
		Public Overloads Function Listen(ByVal localEndPoint As IPEndPoint) As IPEndPoint

			Try

				Me.Disconnect()

				' Set up listener

				Me.tcpListener = New TcpListener(localEndPoint)

				If Ftp.TraceEnabled Then Ftp.Trace("About to listen on data port " & Me.tcpListener.LocalEndpoint.ToString())

				Me.tcpListener.Start()

				If Ftp.TraceEnabled Then Ftp.Trace("Listening on data port " & Me.tcpListener.LocalEndpoint.ToString())

				' The end point is read after Start, so a request for port 0 returns the port
				' actually bound.
				Return CType(Me.tcpListener.LocalEndpoint, IPEndPoint)

			Catch ex As Exception

				Dim errorMessage As String = "Listening on data port failed - " & ex.ToString()
				Ftp.Trace(errorMessage)

				If TypeOf ex Is SocketException Then
					Dim socketException As SocketException = CType(ex, SocketException)
					Ftp.Trace("Socket error code - " & socketException.ErrorCode)
				End If

				If Me.tcpListener IsNot Nothing Then Me.tcpListener.Stop()
				Me.tcpListener = Nothing

				Throw New FtpException(errorMessage, ex)

			End Try

		End Function

		''' <summary>
		''' Handlers receive the running total, not the size of each chunk. With a
		''' SynchronizingObject the event is posted through BeginInvoke and may run after the
		''' transfer has moved on; otherwise it runs on the transferring thread.
		''' </summary>
		Private Sub OnDataTransferred(ByVal bytesTransferred As Long)

			If DataTransferredEvent IsNot Nothing Then

				If Me.SynchronizingObject IsNot Nothing Then

					Me.SynchronizingObject.BeginInvoke(DataTransferredEvent, New Object() {Me, New DataTransferredEventArgs(bytesTransferred)})

				Else

					RaiseEvent DataTransferred(Me, New DataTransferredEventArgs(bytesTransferred))

				End If

			End If

		End Sub

		''' <summary>
		''' Receives data on the data connection and writes it to a stream.
		''' </summary>
		''' <param name="dataStream">
		''' The data stream to which to write the data.
		''' </param>
		Public Sub Receive(ByVal dataStream As Stream)

			If Me.tcpClient Is Nothing Then

				Dim errorMessage As String = "Cannot receive data as not connected"

				Ftp.Trace(errorMessage)
				Throw New FtpException(errorMessage)

			End If

			Try

				Dim totalBytesReceived As Long = 0
				' A zero total marks the start. The call after the loop repeats the last total, so
				' handlers see the final value twice.
				OnDataTransferred(totalBytesReceived)

				Dim stream As NetworkStream = Me.tcpClient.GetStream()
				' Sized from the socket, which is 32768 after Accept or Connect set it.
				Dim buffer(Me.tcpClient.ReceiveBufferSize - 1) As Byte
				Dim bytesReceived As Integer

				Do

					bytesReceived = stream.Read(buffer, 0, buffer.Length)

					' Zero bytes means the server closed the data connection, which in FTP marks
					' the end of the data.
					If bytesReceived = 0 Then

						Ftp.Trace("No more data bytes to receive")
						Exit Do

					Else

						dataStream.Write(buffer, 0, bytesReceived)
						' Each chunk is flushed so the target stream holds the data as it arrives.
						dataStream.Flush()

						totalBytesReceived += bytesReceived

						OnDataTransferred(totalBytesReceived)

						If Ftp.TraceEnabled Then Ftp.Trace("Received " & bytesReceived & " data bytes (total received is " & totalBytesReceived & " bytes)")

					End If

				Loop

				OnDataTransferred(totalBytesReceived)

			Catch ex As Exception

				Dim errorMessage As String = "Receive data failed - " & ex.ToString()
				Ftp.Trace(errorMessage)

				' If the client was cleared during the transfer, the error reports "not connected"
				' instead of socket details.
				If Not Me.tcpClient Is Nothing Then

					If TypeOf ex Is SocketException Then
						Dim socketException As SocketException = CType(ex, SocketException)
						Ftp.Trace("Socket error code - " & socketException.ErrorCode)
					End If

				Else

					errorMessage = "Cannot receive data as not connected"

					Ftp.Trace(errorMessage)

				End If

				Throw New FtpException(errorMessage, ex)

			End Try

		End Sub

		''' <summary>
		''' Sends data from a stream down the data connection.
		''' </summary>
		''' <param name="dataStream">
		''' The data stream containing the data to send.
		''' </param>
		Public Sub Send(ByVal dataStream As Stream)

			If Me.tcpClient Is Nothing Then

				Dim errorMessage As String = "Cannot send data as not connected"
				Ftp.Trace(errorMessage)
				Throw New FtpException(errorMessage)

			End If

			Try

				Dim totalBytesSent As Long = 0
				OnDataTransferred(totalBytesSent)

				Dim stream As NetworkStream = Me.tcpClient.GetStream()
				Dim buffer(Me.tcpClient.SendBufferSize - 1) As Byte
				Dim bytesSent As Integer

				Do

					bytesSent = dataStream.Read(buffer, 0, buffer.Length)

					' The end of the source stream stops sending, but the connection stays open
					' until Disconnect.
					If bytesSent = 0 Then

						Ftp.Trace("No more data bytes to send")
						Exit Do

					Else

						stream.Write(buffer, 0, bytesSent)
						stream.Flush()

						totalBytesSent += bytesSent

						OnDataTransferred(totalBytesSent)

						If Ftp.TraceEnabled Then Ftp.Trace("Sent " & bytesSent & " data bytes (total sent is " & totalBytesSent & " bytes)")

					End If

				Loop

				OnDataTransferred(totalBytesSent)

			Catch ex As Exception

				Dim errorMessage As String = "Send data failed - " & ex.ToString()
				Ftp.Trace(errorMessage)

				If Me.tcpClient IsNot Nothing Then

					If TypeOf ex Is SocketException Then
						Dim socketException As SocketException = CType(ex, SocketException)
						Ftp.Trace("Socket error code - " & socketException.ErrorCode)
					End If

				Else

					errorMessage = "Cannot send data as not connected"

					Ftp.Trace(errorMessage)

				End If

				Throw New FtpException(errorMessage, ex)

			End Try

		End Sub

		''' <summary>
		''' Gets a <see cref="Boolean" /> value indicating whether or not the data connection must be accepted.
		''' </summary>
		Public ReadOnly Property AcceptRequired() As Boolean
			Get
				Return Me.tcpListener IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' Gets a <see cref="Boolean" /> value indicating whether or not the data connection is connected.
		''' </summary>
		Public ReadOnly Property Connected() As Boolean
			Get
				Return Me.tcpClient IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' Gets or sets the amount of time that the client will block awaiting receipt of data.
		''' </summary>
		''' <value>
		''' The receive timeout ("connection timeout") in milliseconds.
		''' </value>
		Public Property ReceiveTimeout() As Integer
			Get
				Return Me._receiveTimeout
			End Get
			Set(ByVal Value As Integer)
				' Also the longest time Accept waits for an incoming connection.
				Me._receiveTimeout = Value
			End Set
		End Property

		''' <summary>
		''' Gets or sets the amount of time that the client will block while sending data.
		''' </summary>
		''' <value>
		''' The send timeout in milliseconds.
		''' </value>
		Public Property SendTimeout() As Integer
			Get
				Return Me._sendTimeout
			End Get
			Set(ByVal Value As Integer)
				Me._sendTimeout = Value
			End Set
		End Property

		''' <summary>
		''' Gets the stream used to receive data.
		''' </summary>
		''' <value>
		''' A <see cref="System.IO.Stream" /> used to receive data.
		''' </value>
		Public ReadOnly Property Stream() As System.IO.Stream
			Get
				If Me.tcpClient Is Nothing Then
					' Returns Nothing rather than throwing when not connected.
					Return Nothing
				Else
					Return Me.tcpClient.GetStream()
				End If
			End Get
		End Property

		''' <summary>
		''' Gets or sets the synchronizing object.
		''' </summary>
		''' <value>
		''' An <see cref="System.ComponentModel.ISynchronizeInvoke" /> implementation.
		''' </value>
		Public Property SynchronizingObject() As ISynchronizeInvoke
			Get
				Return Me._synchronizingObject
			End Get
			Set(ByVal Value As ISynchronizeInvoke)
				Me._synchronizingObject = Value
			End Set
		End Property

	End Class

End Namespace

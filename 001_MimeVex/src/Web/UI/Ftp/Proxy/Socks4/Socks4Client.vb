' Opens a TCP connection through a SOCKS 4 or 4A proxy to a destination host and port. The public
' Connect overloads funnel into one four-argument Connect. It gets a TcpClient from the base
' class, writes the connect request built by Socks4ConnectCommand, then reads the reply and checks
' it with Socks4CommandReply. The request is fully written before the reply is read, and the same
' client is returned as the tunnelled connection. Any failure is traced when tracing is on and
' rethrown as a ProxyException.
Imports System
Imports System.Net.Sockets

Namespace Web.UI.Ftp.Proxy.Socks4

	Friend Class Socks4Client
		Inherits ProxyClientBase

		' Default port of the remote SOCKS 4 proxy server
		Const defaultProxyPort As Integer = 1080

		' Maximum length of the server response
		Const maximumResponseLength As Integer = 1024

		' Length of a SOCKS 4 reply, which is read exactly so the server's first bytes stay unread
		Const replyLength As Integer = 8

		''' <summary>
		''' Copied into every connect request so the command builder knows whether to use the 4A
		''' form; only the constructor sets it.
		''' </summary>
		Private isSocks4A As Boolean

		Public Sub New(ByVal proxyAddress As String)
			Me.New(proxyAddress, defaultProxyPort)

		End Sub 'New


		Public Sub New(ByVal proxyAddress As String, ByVal proxyPort As Integer)
			Me.New(proxyAddress, proxyPort, False)

		End Sub 'New


		''' <summary>
		''' The shorter constructors chain here, so a client built from an address alone uses port
		''' 1080 and plain SOCKS 4.
		''' </summary>
		Public Sub New(ByVal proxyAddress As String, ByVal proxyPort As Integer, ByVal isSocks4A As Boolean)
			MyBase.New(proxyAddress, proxyPort)
			Me.isSocks4A = isSocks4A

		End Sub 'New

		Public Overloads Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer) As TcpClient
			' Passes no user name, and the next overload adds no password.
			Return Connect(serverAddress, serverPort, CType(Nothing, String))

		End Function 'Connect

		Public Overloads Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String) As TcpClient
			Return Connect(serverAddress, serverPort, userName, Nothing)
		End Function


		Public Overrides Overloads Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String, ByVal password As String) As TcpClient
			Dim tcpClient As TcpClient = Nothing

			Try
				' The password goes only to the base Connect; SendSocksConnectCommand is given
				' just the user name.
				tcpClient = MyBase.Connect(serverAddress, serverPort, userName, password)

				' Send the connect request and receive the reply
				Me.SendSocksConnectCommand(tcpClient, serverAddress, serverPort, userName)
				Me.ReceiveSocksConnectReply(tcpClient)

				Return tcpClient

			Catch e As Exception
				' The client is Nothing if the base Connect threw, so it is closed only when it
				' exists, releasing the socket before the exception leaves.
				If tcpClient IsNot Nothing Then
					tcpClient.Close()
				End If

				Dim message As String = "An error occurred connecting to the SOCKS 4 proxy server."

				If Proxy.TraceEnabled Then
					Proxy.Trace(message)
					Proxy.Trace(e.ToString())
				End If

				' Errors from the helper methods are already ProxyException, so the caller gets
				' this message with theirs nested as InnerException.
				Throw New ProxyException(message, e)
			End Try
		End Function 'Connect

		Private Sub ReceiveSocksConnectReply(ByVal tcpClient As TcpClient)
			Try
				Dim response As Byte() = New Byte(maximumResponseLength - 1) {}
				' Although the buffer holds 1024 bytes, only replyLength (8) bytes are requested,
				' so nothing past the reply is consumed.
				Dim bytesReceived As Integer = ReadExactly(tcpClient.GetStream(), response, 0, replyLength)

				' A count of zero or less means no reply arrived; this exception is caught below
				' and wrapped again.
				If bytesReceived <= 0 Then
					Dim message As String = "No response was received from the proxy server."

					Throw New ProxyException(message)
				End If

				If Proxy.TraceEnabled Then
					Proxy.TraceBytes("Received:", response, 0, bytesReceived)
				End If

				' Parse the response and check the status of the reply
				Dim socks4Reply As New Socks4CommandReply(response, 0, bytesReceived)
				' Any code other than RequestGranted fails the connect, and Connect then closes
				' the socket.
				If socks4Reply.ReplyCode <> ReplyCode.RequestGranted Then
					Dim message As String = "The proxy server returned the error code - " & socks4Reply.ReplyCode.ToString()

					Throw New ProxyException(message)
				End If

			Catch e As Exception
				Dim message As String = "An error occurred receiving the SOCKS 4 reply."

				If Proxy.TraceEnabled Then
					Proxy.Trace(message)
					Proxy.Trace(e.ToString())
				End If

				Throw New ProxyException(message, e)
			End Try
		End Sub 'ReceiveSocksConnectReply

		Private Sub SendSocksConnectCommand(ByVal tcpClient As TcpClient, ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String)
			Try
				Dim socks4Command As New Socks4ConnectCommand()
				socks4Command.DestinationAddress = serverAddress
				socks4Command.DestinationPort = serverPort
				socks4Command.UserName = userName
				socks4Command.IsSocks4A = isSocks4A

				Dim socks4CommandBytes As Byte() = socks4Command.ToByteArray()

				If Proxy.TraceEnabled Then
					Proxy.TraceBytes("Sending:", socks4CommandBytes)
				End If

				tcpClient.GetStream().Write(socks4CommandBytes, 0, socks4CommandBytes.Length)
				tcpClient.GetStream().Flush()

			Catch e As Exception
				Dim message As String = "An error occurred sending the SOCKS 4 connect request."

				If Proxy.TraceEnabled Then
					Proxy.Trace(message)
					Proxy.Trace(e.ToString())
				End If

				Throw New ProxyException(message, e)
			End Try
		End Sub 'SendSocksConnectCommand
	End Class 'Socks4Client 
End Namespace 'Socks4

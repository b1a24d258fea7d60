' Opens a tunnel through an HTTP proxy. Connect gets a TcpClient from the base class, writes a
' CONNECT request with optional Basic credentials, then reads the reply header before returning
' the client for the tunnelled traffic. Any failure closes the client and is rethrown as a
' ProxyException.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace Web.UI.Ftp.Proxy.Http

	Friend Class HttpProxyClient
		Inherits ProxyClientBase

		Private Const defaultProxyPort As Integer = 80

		Sub New(ByVal proxyAddress As String)
			Me.New(proxyAddress, defaultProxyPort)
		End Sub

		Sub New(ByVal proxyAddress As String, ByVal proxyPort As Integer)
			MyBase.New(proxyAddress, proxyPort)
		End Sub

		''' <summary>
		''' Passing Nothing for both credentials makes SendHttpConnect leave out the authorization
		''' headers.
		''' </summary>
		Public Overloads Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer) As TcpClient
			Return Connect(serverAddress, serverPort, Nothing, Nothing)
		End Function

		Public Overrides Overloads Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String, ByVal password As String) As TcpClient

			Dim tcpClient As TcpClient = Nothing

			Try

				tcpClient = MyBase.Connect(serverAddress, serverPort, userName, password)

				' The request and the reply check must both finish on this same stream before the
				' client is returned, because the caller then uses that stream for the tunnelled
				' data.
				SendHttpConnect(tcpClient, serverAddress, serverPort, userName, password)

				ReceiveHttpConnectReply(tcpClient)

				Return tcpClient

			Catch ex As Exception

				' Closing here means a failed handshake does not leave an open socket behind; the
				' caller gets either a ready client or an exception.
				If tcpClient IsNot Nothing Then tcpClient.Close()

				Dim errorMessage As String = "An error occurred connecting to the HTTP proxy server."
				If Proxy.TraceEnabled Then
					Proxy.Trace(errorMessage)
					Proxy.Trace(ex.ToString())
				End If

				Throw New ProxyException(errorMessage, ex)

			End Try

		End Function

		Private Sub ReceiveHttpConnectReply(ByVal tcpClient As TcpClient)

			Try

				' The reply header is read byte by byte up to the blank line, so no byte of the
				' tunnelled traffic that follows it is taken from the stream.
				Dim stream As NetworkStream = tcpClient.GetStream()
				Dim header As New StringBuilder()
				' Stops once the last four characters are CR LF CR LF, or at end of stream, where
				' ReadByte returns -1.
				Do Until header.Length >= 4 AndAlso header.ToString(header.Length - 4, 4) = vbCrLf & vbCrLf
					Dim value As Integer = stream.ReadByte()
					If value < 0 Then Exit Do
					' ChrW maps each byte to the same code point, so ASCII header text is kept as
					' it is.
					header.Append(ChrW(value))
				Loop
				Dim reader As New StringReader(header.ToString())
				Dim line As String = reader.ReadLine()

				' A proxy that closes the connection before sending anything leaves the header
				' empty, so the first ReadLine returns Nothing.
				If line Is Nothing Then

					Dim errorMessage As String = "No response was received from the proxy server."
					Proxy.Trace(errorMessage)
					Throw New ProxyException(errorMessage)

				End If

				If Proxy.TraceEnabled Then Proxy.Trace("Received: " & line)

				If Not line.StartsWith("HTTP") Then

					Dim errorMessage As String = "The response format is unexpected."
					Proxy.Trace(errorMessage)
					Throw New ProxyException(errorMessage)

				Else

					' For "HTTP/1.0 200 Connection established" the second part is "200", which
					' passes; a "407" status is rejected with that code in the message.
					Dim lineParts() As String = line.Split(" "c)

					If lineParts.Length < 2 Then

						Dim errorMessage As String = "The response format is unexpected."
						Proxy.Trace(errorMessage)
						Throw New ProxyException(errorMessage)

					ElseIf Not lineParts(1).StartsWith("2") Then

						Dim errorMessage As String = "An HTTP error response code of " & lineParts(1) & " was returned by the proxy server."
						Proxy.Trace(errorMessage)
						Throw New ProxyException(errorMessage)

					End If

				End If

				' The remaining header lines are only traced. A header cut off by end of stream
				' reaches Nothing before any blank line and is rejected as incomplete.
				Do

					line = reader.ReadLine()

					If line Is Nothing Then

						Dim errorMessage As String = "The response received from the proxy server is incomplete."
						Proxy.Trace(errorMessage)
						Throw New ProxyException(errorMessage)

					ElseIf line.Trim().Length = 0 Then

						Exit Do

					Else

						If Proxy.TraceEnabled Then Proxy.Trace("Received: " & line)

					End If

				Loop

			Catch ex As Exception

				Dim errorMessage As String = "An error occurred receiving the HTTP connect reply."
				If Proxy.TraceEnabled Then
					Proxy.Trace(errorMessage)
					Proxy.Trace(ex.ToString())
				End If

				Throw New ProxyException(errorMessage, ex)

			End Try

		End Sub

		Private Sub SendHttpConnect(ByVal tcpClient As TcpClient, ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String, ByVal password As String)

			Try

				Dim writer As New StreamWriter(tcpClient.GetStream(), Encoding.ASCII)
				writer.NewLine = vbCrLf
				' The target passes through Proxy.ResolveAddress, and its string form becomes the
				' CONNECT target.
				Dim serverEndPoint As String = Proxy.ResolveAddress(serverAddress, serverPort).ToString()

				If Proxy.TraceEnabled Then Proxy.Trace("Sending connect request to HTTP proxy: " & serverEndPoint)

				Dim line As StringBuilder
				line = New StringBuilder()
				line.AppendFormat("CONNECT {0} HTTP/1.0", serverEndPoint)
				writer.WriteLine(line.ToString())

				' Either credential alone is enough to send the headers. A Nothing half adds
				' nothing in ToBase64, so user "a" with no password encodes "a:".
				If userName IsNot Nothing OrElse password IsNot Nothing Then

					If Proxy.TraceEnabled Then Proxy.Trace("User name: " & userName)

					Dim base64 As String = ToBase64(userName, password)

					line = New StringBuilder()
					' The same Basic value goes out as both Authorization and Proxy-Authorization.
					line.AppendFormat("Authorization: Basic {0}", base64)
					line.ToString()
					writer.WriteLine(line.ToString())

					line = New StringBuilder()
					line.AppendFormat("Proxy-Authorization: Basic {0}", base64)
					line.ToString()
					writer.WriteLine(line.ToString())

				End If

				' The blank line ends the request header. Flush is needed because the writer is
				' never closed, so nothing would reach the proxy without it.
				writer.WriteLine()
				writer.Flush()

			Catch ex As Exception

				Dim errorMessage As String = "An error occurred sending the HTTP connect request."
				If Proxy.TraceEnabled Then
					Proxy.Trace(errorMessage)
					Proxy.Trace(ex.ToString())
				End If

				Throw New ProxyException(errorMessage, ex)

			End Try

		End Sub

		Private Function ToBase64(ByVal userName As String, ByVal password As String) As String
			Dim builder As New StringBuilder()
			builder.Append(userName)
			builder.Append(":"c)
			builder.Append(password)
			' Encoding.Default depends on the runtime and the system, so non-ASCII credentials may
			' encode to different bytes on different machines.
			Dim buffer() As Byte = Encoding.Default.GetBytes(builder.ToString())
			Return Convert.ToBase64String(buffer)
		End Function


	End Class

End Namespace

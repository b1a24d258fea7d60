Imports System
Imports System.IO
Imports System.Text
Imports MimeVex.Mail.Pop3
Imports MimeVex.Mail.Encryption.Security.Ssl.[Shared]
Imports MimeVex.Mail.Encryption.Security.Ssl
Imports MimeVex.Mail.Encryption.Security.Certificates
Imports System.Net
Imports System.Net.Sockets

Namespace Mail.SSL
	''' <summary>
	''' POP3 transport over a TLS client SecureSocket. connect resolves the host, connects, and
	''' wraps the socket in a SecureNetworkStream and a StreamReader. recv reads reply lines through
	''' that reader, while send writes bytes directly to the socket. connect must succeed before
	''' send or recv. Logging is optional and happens only after SetWriteToLog supplies a WriteToLog
	''' delegate.
	''' </summary>
	Public Class POP3_SSL
		Implements IPOP3Transport
		''' <summary>
		''' Configures a TLS 1 client with manual certificate checking through OnVerify. The socket
		''' is created here once, so Close ends this instance's only socket.
		''' </summary>
		Public Sub New()
			Dim options As SecurityOptions = New SecurityOptions(Encryption.Security.Ssl.SecureProtocol.Tls1)
			options.AllowedAlgorithms = SslAlgorithms.SECURE_CIPHERS
			options.Entity = ConnectionEnd.Client
			options.VerificationType = CredentialVerification.Manual
			options.Verifier = New CertVerifyEventHandler(AddressOf OnVerify)
			options.Flags = SecurityFlags.Default
			socket_ = New SecureSocket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp, options)
		End Sub
		''' <summary>
		''' Nothing turns logging off, and every logging site checks for it first.
		''' </summary>
		Private logger_ As WriteToLog = Nothing

		Private socket_ As Encryption.Security.Ssl.SecureSocket
		''' <summary>
		''' stream_ and reader_ stay Nothing until connect succeeds. Flush tolerates Nothing, and
		''' recv relies on the Connected check before it uses reader_.
		''' </summary>
		Private stream_ As SecureNetworkStream = Nothing
		Private reader_ As StreamReader = Nothing

		Public Sub Close() Implements IPOP3Transport.Close
			socket_.Close()
		End Sub

		Public Function connect(server As String, port As Integer) As Long Implements IPOP3Transport.connect
			Dim hostentry As IPHostEntry = Nothing
			Try
				' Every DNS failure becomes a POP3InnerException. The throw for a Nothing result
				' is itself caught by the Catch below and wrapped a second time.
				hostentry = Dns.GetHostByName(server)
				If hostentry Is Nothing Then
					If logger_ IsNot Nothing Then
						logger_("DNS Error GetHostByName" & vbCr & vbLf)
					End If
					Throw New POP3InnerException("DNS Error GetHostByName")
				End If
			Catch ex As Exception
				Throw New POP3InnerException("DNS Error GetHostByName", ex)
			End Try

			Dim ep As IPEndPoint = Nothing
			Try
				' Only the first resolved address is tried. An out-of-range port raises
				' ArgumentOutOfRangeException, which this ArgumentException handler catches.
				ep = New IPEndPoint(hostentry.AddressList(0), port)
				If ep Is Nothing Then
					If logger_ IsNot Nothing Then
						logger_("IPEndPoint Error. " & vbCr & vbLf)
					End If
					Throw New POP3InnerException("Error invalid IPEndPoint")
				End If
			Catch ex As ArgumentException
				If logger_ IsNot Nothing Then
					logger_("IPEndPoint error. " & ex.ToString() & vbCr & vbLf)
				End If
				Throw New POP3InnerException("Error invalid IPEndPoint")
			End Try
			Try
				' CommonName must be set before Connect because OnVerify checks the certificate
				' chain against socket.CommonName during the handshake.
				socket_.CommonName = server
				socket_.Connect(ep)
				stream_ = New SecureNetworkStream(socket_)
				reader_ = New StreamReader(stream_)
				' Returns 0 on success; every failure throws instead of returning a code.
				Return 0
			Catch ex As Exception
				If logger_ IsNot Nothing Then
					logger_("Error connecting to server. " & ex.ToString() & vbCr & vbLf)
				End If
				Throw New POP3InnerException("Error connecting to server.")
			End Try
		End Function


		Public Sub Flush() Implements IPOP3Transport.Flush
			If stream_ IsNot Nothing Then
				stream_.Flush()
			End If
		End Sub
		Public Overloads Function GetTimeoutValue() As Integer Implements IPOP3Transport.GetTimeoutValue
			' Reports the send timeout only. SetTimeoutValue sets the send and receive timeouts to
			' the same value, so this figure matches both unless they are changed elsewhere.
			Return Convert.ToInt32(socket_.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout))
		End Function
		''' <summary>
		''' Logs each certificate in the chain, then verifies the chain as a server certificate for
		''' the name set in connect. It sets e.Valid only to False and never to True, so a valid
		''' status leaves whatever value e.Valid already had.
		''' </summary>
		Friend Sub OnVerify(socket As SecureSocket, remote As Certificate, chain As CertificateChain, e As VerifyEventArgs)

			Dim list As Certificate() = chain.GetCertificates()
			Dim i As Integer
			i = 0
			While i < list.Length
				If logger_ IsNot Nothing Then
					logger_(list(i).ToString(True))
				End If
				i += 1
			End While

			Dim status As CertificateStatus = chain.VerifyChain(socket.CommonName, AuthType.Server)
			If logger_ IsNot Nothing Then
				logger_(status.ToString())
			End If
			If status <> CertificateStatus.ValidCertificate Then
				e.Valid = False
			End If
		End Sub

		Public Overloads Function Receive(a() As Byte, i As Integer, b As SocketFlags) As Integer Implements IPOP3Transport.Receive
			Return socket_.Receive(a, i, b)
		End Function

		''' <summary>
		''' Returns 0 and puts the reply in str. The argument i only sizes the buffer: for example,
		''' 100 gives a capacity of 150. Every failure, including the Nothing line thrown inside the
		''' Try, reaches the Catch and is wrapped with the original as the inner exception.
		''' </summary>
		Public Function recv(ByRef str As String, i As Integer) As Integer Implements IPOP3Transport.recv
			If socket_.Connected = False Then
				Throw New POP3InnerException("Socket not connected. Either you did not call connect or the connection was closed.")
			End If
			Try
				Dim buf As New StringBuilder(CInt(Fix(i * 1.5)))
				Dim strmReader As StreamReader = reader_
				Dim line As String = strmReader.ReadLine()
				If line Is Nothing Then
					Throw New POP3InnerException("Error receiving data from socket. ")
				End If
				' Skips one empty line. If the next read returns Nothing, line.Length throws and
				' that error ends up in the Catch.
				If line.Length <= 0 Then
					line = strmReader.ReadLine()
				End If
				Do
					buf.Append(line)
					buf.Append(vbCr + vbLf)
					' A '-' as the fourth character marks a continuation line. For example,
					' "250-a" followed by "250 b" gives "250-a" & vbCrLf & "250 b" & vbCrLf. A
					' line of three or fewer characters ends the reply.
					If line.Length > 3 AndAlso line.Substring(3, 1) = "-" Then
						line = strmReader.ReadLine()
					Else
						str = buf.ToString()
						If logger_ IsNot Nothing Then
							logger_(str)
						End If
						Return 0
					End If
				Loop
			Catch ex As Exception
				If logger_ IsNot Nothing Then
					logger_("Error receiving data from socket. " & ex.ToString())
				End If
				Throw New POP3InnerException("Error receiving data from socket.", ex)
			End Try
		End Function
		Public Overloads Function send(str As String, b As Boolean) As Long Implements IPOP3Transport.send
			' Encodes with Encoding.Default and passes the logging flag through.
			Return send(str, b, Encoding.Default)
		End Function

		''' <summary>
		''' Does not check Connected, and it rethrows the original exception instead of wrapping it
		''' in POP3InnerException like the string overload does.
		''' </summary>
		Public Overloads Function send(bytes As Byte(), num As Integer) As Long Implements IPOP3Transport.send
			Try
				Return socket_.Send(bytes, num, SocketFlags.None)
			Catch e As Exception
				If logger_ IsNot Nothing Then
					logger_("Error sending data to socket. " & e.ToString())
				End If
				Throw e
			End Try
		End Function

		Public Overloads Function send(str As String, bLog As Boolean, c As Encoding) As Long Implements IPOP3Transport.send
			If socket_.Connected = False Then
				Throw New POP3InnerException("Socket not connected. Either you did not call connect or the connection was closed.")
			End If
			Try
				' bLog = False keeps this string out of the log even when a logger is set, while
				' errors are still logged.
				Dim bytes As Byte() = c.GetBytes(str.ToCharArray())
				If logger_ IsNot Nothing Then
					If bLog = True Then
						logger_(str)
					End If
				End If

				' Returns the byte count that the socket's Send reports.
				Return socket_.Send(bytes, 0, bytes.Length, SocketFlags.None)
			Catch ex As Exception
				If logger_ IsNot Nothing Then
					logger_("Error sending data to socket. " & ex.ToString())
				End If
				Throw New POP3InnerException("Error writing to socket.", ex)
			End Try
		End Function

		Public Overloads Sub SetTimeoutValue(t As Integer) Implements IPOP3Transport.SetTimeoutValue
			' Applies the same value to both the receive and send timeouts.
			socket_.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, t)
			socket_.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, t)
		End Sub
		Public Overloads Sub SetWriteToLog(logger As Object) Implements IPOP3Transport.SetWriteToLog
			' DirectCast throws InvalidCastException for anything that is not a WriteToLog.
			' Passing Nothing is accepted and turns logging off.
			logger_ = DirectCast(logger, WriteToLog)
		End Sub
		Public Overloads Sub Shutdown(a As SocketShutdown) Implements IPOP3Transport.Shutdown
			socket_.Shutdown(a)
		End Sub
	End Class
End Namespace

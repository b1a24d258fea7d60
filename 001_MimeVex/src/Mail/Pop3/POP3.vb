' Drives a POP3 session over a pluggable transport: Connect reads the greeting and keeps any
' angle-bracket timestamp, Login authenticates with one of several schemes, and the other methods
' issue commands and parse the replies. Single-line commands go through sendCommand, which leaves
' the reply in response_ for the caller to parse. Multi-line listings and downloads read line by
' line through a TransportReader until the lone-dot terminator. Each protocol line passes through
' Log, which raises ProtocolLog and can also append to a file. Cancel sets a flag and shuts the
' socket down, so a blocked call fails and surfaces as POP3CancelException.
Option Explicit On 
Option Strict On

Imports MimeVex.Mail.SSL
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.Sockets

Namespace Mail.Pop3
	Public Class POP3

		''' <summary>
		''' Raised as (total, received) during downloads; received counts raw line bytes, and a
		''' final event with both values equal marks completion.
		''' </summary>
		Public Event DownloadStatus As POP3DownloadStatus

		''' <summary>
		''' Receives each command reply and listing line as it is read.
		''' </summary>
		Public Event ProtocolLog As POP3ProtocolLog


		''' <summary>
		''' Starts with a plain NotSSL transport whose log output goes through Log, so the timeout
		''' can be set before connecting.
		''' </summary>
		Public Sub New()

			proto_ = New NotSSL
			proto_.SetWriteToLog(New WriteToLog(AddressOf Log))

		End Sub

		''' <summary>
		''' Shutting the socket down makes any read in progress fail; the catch blocks then see
		''' cancelled_ and throw POP3CancelException. Shutdown errors, such as when not connected,
		''' are ignored.
		''' </summary>
		Public Sub Cancel()
			cancelled_ = True
			Try
				proto_.Shutdown(Net.Sockets.SocketShutdown.Both)
			Catch
			End Try
		End Sub

		''' <summary>
		''' Replaces the current transport with a fresh NotSSL one, keeps the timeout, and uses the
		''' standard POP3 port 110.
		''' </summary>
		Public Sub Connect(ByVal server As String)
			Dim t As Integer = proto_.GetTimeoutValue
			proto_.Close()
			proto_ = New NotSSL
			proto_.SetWriteToLog(New WriteToLog(AddressOf Log))
			proto_.SetTimeoutValue(t)
			Connect(server, 110)
		End Sub

		''' <summary>
		''' Uses the current transport as is and clears the cancel flag. A greeting such as "+OK
		''' ready &lt;12.34@host&gt;" stores "&lt;12.34@host&gt;" in banner_ for APOP; without both
		''' brackets banner_ keeps its old value.
		''' </summary>
		Public Sub Connect(ByVal server As String, ByVal port As Integer)
			cancelled_ = False
			Try
				proto_.connect(server, port)
				proto_.recv(response_, 4096)
			Catch ie As POP3InnerException
				' Transport failures while connecting or reading the greeting surface as
				' connection errors.
				Throw New POP3ConnectionException(ie.Message, ie.InnerException)
			End Try

			Log(response_)
			If Not response_.StartsWith("+") Then _
				Throw New POP3ProtocolException(response_)

			Dim i As Integer = response_.IndexOf("<")
			If i <> -1 Then
				Dim j As Integer = response_.IndexOf(">")
				If j <> -1 Then
					banner_ = response_.Substring(i, j - i + 1)
				End If
			End If
		End Sub

		''' <summary>
		''' The object must implement IPOP3Transport or the cast throws; it replaces the current
		''' transport and is hooked to Log.
		''' </summary>
		Public Sub Connect(ByVal POP3Server As String, ByVal Port As Integer, ByVal SSLInterface As Object)
			proto_ = CType(SSLInterface, IPOP3Transport)
			proto_.SetWriteToLog(New WriteToLog(AddressOf Log))
			Connect(POP3Server, Port)
		End Sub

		Public Sub DeleteMessage(ByVal pos As Integer)
			sendCommand("DELE " + pos.ToString)
		End Sub

		''' <summary>
		''' QUIT and shutdown failures are ignored so the transport is still closed. It is then
		''' replaced by a fresh NotSSL transport with the same timeout, so the object can connect
		''' again.
		''' </summary>
		Public Sub Disconnect()
			Dim i As Integer = proto_.GetTimeoutValue
			Try
				sendCommand("QUIT")
				proto_.Shutdown(Net.Sockets.SocketShutdown.Both)
			Catch
			End Try
			proto_.Close()
			proto_ = New NotSSL
			proto_.SetWriteToLog(New WriteToLog(AddressOf Log))
			proto_.SetTimeoutValue(i)
		End Sub

		''' <summary>
		''' Sends TOP for the header plus Lines body lines; the LIST size is fetched first and
		''' serves only as the progress total.
		''' </summary>
		Public Sub DownloadHeader(ByVal OrdinalPosition As Integer, ByVal OutStream As Stream, ByVal Lines As Integer)
			Try
				Dim reported As Integer = 0
				Dim size As Integer = GetMessageSize(OrdinalPosition)

				proto_.send("TOP " + OrdinalPosition.ToString + " " + Lines.ToString + Constants.vbCrLf, True)

				Dim r As New SSL.TransportReader(proto_)
				response_ = r.GetLine
				Log(response_)
				If response_ Is Nothing OrElse Not response_.StartsWith("+") Then _
					Throw New POP3ProtocolException(response_)

				Dim b() As Byte
				b = r.GetBytes
				' Each chunk is one raw line. A three-byte line starting with a dot is the
				' terminator, and any other leading dot is byte-stuffing that is dropped before
				' writing.
				Do While b.Length > 0

					If b(0) = Convert.ToByte("."c) AndAlso b.Length = 3 Then Exit Do

					Dim idx As Integer
					idx = 0

					If b(0) = Convert.ToByte("."c) Then idx += 1

					OutStream.Write(b, idx, b.Length - idx)

					' If the LIST size was too small, the total grows with the count: with size
					' 100 and 120 bytes read, the event reports (120, 120).
					If Not DownloadStatusEvent Is Nothing Then
						reported += b.Length
						If reported > size Then size = reported
						RaiseEvent DownloadStatus(size, reported)
					End If
					b = r.GetBytes

				Loop

				RaiseEvent DownloadStatus(reported, reported)

			Catch e As System.Exception
				If cancelled_ Then Throw New POP3CancelException("Operation was cancelled.")
				Throw e
			End Try
		End Sub

		''' <summary>
		''' Same reading loop as DownloadHeader but with RETR. The LIST round trip is skipped when
		''' no DownloadStatus handler is attached, leaving size 0.
		''' </summary>
		Public Sub DownloadMessage(ByVal OrdinalPosition As Integer, ByVal OutStream As Stream)
			Try
				Dim size As Integer = 0
				Dim reported As Integer = 0

				If Not DownloadStatusEvent Is Nothing Then _
					size = GetMessageSize(OrdinalPosition)

				proto_.send("RETR " + OrdinalPosition.ToString + Constants.vbCrLf, True)

				Dim r As New SSL.TransportReader(proto_)
				response_ = r.GetLine
				Log(response_)
				If response_ Is Nothing OrElse Not response_.StartsWith("+") Then _
					Throw New POP3ProtocolException(response_)

				Dim b() As Byte
				b = r.GetBytes
				Do While b.Length > 0

					If b(0) = Convert.ToByte("."c) AndAlso b.Length = 3 Then Exit Do

					Dim idx As Integer
					idx = 0

					If b(0) = Convert.ToByte("."c) Then idx += 1

					OutStream.Write(b, idx, b.Length - idx)

					If Not DownloadStatusEvent Is Nothing Then
						reported += b.Length
						If reported > size Then size = reported
						RaiseEvent DownloadStatus(size, reported)
					End If
					b = r.GetBytes

				Loop

				RaiseEvent DownloadStatus(reported, reported)

			Catch e As System.Exception
				If cancelled_ Then Throw New POP3CancelException("Operation was cancelled.")
				Throw e
			End Try
		End Sub

		Public Function GetMessageCount() As Integer
			Dim i As Integer = 0
			Return GetMessageCount(i)
		End Function

		''' <summary>
		''' STAT replies "+OK count octets", so "+OK 3 4500" returns 3 and sets MessageSize to 4500;
		''' a malformed reply becomes POP3ParseException.
		''' </summary>
		Public Function GetMessageCount(ByRef MessageSize As Integer) As Integer

			sendCommand("STAT")

			Try
				Dim strings() As String = response_.Split(" "c)
				MessageSize = Convert.ToInt32(strings(2))
				Return Convert.ToInt32(strings(1))
			Catch e As System.Exception
				Throw New POP3ParseException("Error parsing response. " + response_, e)
			End Try

		End Function

		''' <summary>
		''' The UIDL reply "+OK 2 abc123" yields "abc123"; TrimEnd removes the line ending.
		''' </summary>
		Public Function GetMessageID(ByVal pos As Integer) As String
			sendCommand("UIDL " + pos.ToString)

			Try
				Return response_.Split(" "c)(2).TrimEnd()
			Catch e As System.Exception
				Throw New POP3ParseException("Error parsing response. " + response_, e)
			End Try
		End Function

		''' <summary>
		''' After the status line, each listing line is "ordinal uid"; the loop ends at the lone dot
		''' or when the reader returns Nothing.
		''' </summary>
		Public Function GetMessageIDCollection() As MessageIDCollection

			Dim coll As New MessageIDCollection
			Try
				Dim r As New SSL.TransportReader(proto_)

				proto_.send("UIDL" + Constants.vbCrLf, True)

				response_ = r.GetLine
				Log(response_)
				If response_ Is Nothing OrElse Not response_.StartsWith("+") Then _
					Throw New POP3ProtocolException(response_)

				response_ = r.GetLine
				Log(response_)
				Do While Not response_ Is Nothing AndAlso response_ <> "."

					Dim strings() As String = response_.Split(" "c)
					Dim info As New MessageID()
					info.UniqueID = strings(1)
					info.OrdinalPosition = Convert.ToInt32(strings(0))
					coll.Add(info)

					response_ = r.GetLine
					Log(response_)
				Loop

				Return coll

			Catch e As System.Exception
				If cancelled_ Then Throw New POP3CancelException("Operation was cancelled.")
				Throw e
			End Try
		End Function

		''' <summary>
		''' Returns the third field, so "+OK 4 1200" yields 1200.
		''' </summary>
		Public Function GetMessageSize(ByVal pos As Integer) As Integer
			sendCommand("LIST " + pos.ToString)

			Try
				Return Convert.ToInt32(response_.Split(" "c)(2))
			Catch e As System.Exception
				Throw New POP3ParseException("Error parsing response. " + response_, e)
			End Try
		End Function

		''' <summary>
		''' Listing lines are "ordinal size", so "2 830" adds position 2 with size 830.
		''' </summary>
		Public Function GetMessageSizeCollection() As MessageSizeCollection
			Dim coll As New MessageSizeCollection()
			Try
				proto_.send("LIST" + Constants.vbCrLf, True)

				Dim r As New SSL.TransportReader(proto_)
				response_ = r.GetLine
				Log(response_)
				If response_ Is Nothing OrElse Not response_.StartsWith("+") Then _
					Throw New POP3ProtocolException(response_)

				response_ = r.GetLine
				Log(response_)
				Do While Not response_ Is Nothing AndAlso response_ <> "."
					Dim strings() As String = response_.Split(" "c)
					Dim info As New MessageSize()
					info.Size = Convert.ToInt32(strings(1))
					info.OrdinalPosition = Convert.ToInt32(strings(0))
					coll.Add(info)
					response_ = r.GetLine
					Log(response_)
				Loop

				Return coll

			Catch e As System.Exception
				If cancelled_ Then Throw New POP3CancelException("Operation was cancelled.")
				Throw e
			End Try
		End Function

		''' <summary>
		''' Returns the second field of the reply, so "+OK 7" returns 7.
		''' </summary>
		Public Function Last() As Integer
			sendCommand("LAST")

			Try
				Return Convert.ToInt32(response_.Split(" "c)(1))
			Catch e As System.Exception
				Throw New POP3ParseException("Error parsing response. " + response_, e)
			End Try
		End Function

		''' <summary>
		''' The file is opened in append mode on each call and closed again. CR and LF are trimmed
		''' from both ends, and any file error is swallowed so logging does not interrupt the
		''' session. Returns 0.
		''' </summary>
		Private Function Log(ByVal str As String) As Integer
			RaiseEvent ProtocolLog(str)

			If Not log_name_ Is Nothing AndAlso log_name_.Trim <> "" Then
				Dim logStream As FileStream
				Dim writer As StreamWriter
				logStream = Nothing
				writer = Nothing
				Try
					logStream = File.Open(log_name_, FileMode.Append, FileAccess.Write, FileShare.Read)
					writer = New StreamWriter(logStream)
					writer.WriteLine(str.Trim(Chr(13), Chr(10)))
				Catch
				Finally
					If Not writer Is Nothing Then _
						writer.Close()
					If Not logStream Is Nothing Then _
						logStream.Close()
				End Try
			End If
			Return 0

		End Function

		''' <summary>
		''' Uses AuthMode.Degrade, which is handled by the USER/PASS branch below.
		''' </summary>
		Public Sub Login(ByVal name As String, ByVal pass As String)

			Login(name, pass, AuthMode.Degrade)
		End Sub

		Public Sub Login(ByVal name As String, ByVal pass As String, ByVal mode As AuthMode)

			Select Case mode
				' The digest is MD5 over the greeting timestamp followed by the password, sent as
				' lowercase hex with BitConverter's hyphens removed; it depends on Connect having
				' stored banner_.
				Case AuthMode.APOP

					Dim md5CryptoService As New MD5CryptoServiceProvider
					Dim b() As Byte = md5CryptoService.ComputeHash(Encoding.ASCII.GetBytes(banner_ + pass))

					sendCommand("APOP " + name + " " + BitConverter.ToString(b).Replace("-", "").ToLower)

				Case AuthMode.AuthLogin

					' Name and password are base64-encoded in the system default encoding and each
					' is sent as its own command; any failure in the three steps becomes
					' POP3AuthenticationException.
					Try
						Me.sendCommand("AUTH LOGIN")
						Me.sendCommand(Convert.ToBase64String(Encoding.Default.GetBytes(name)))
						Me.sendCommand(Convert.ToBase64String(Encoding.Default.GetBytes(pass)))
					Catch e As System.Exception
						Throw New POP3AuthenticationException(response_, e)
					End Try

				Case AuthMode.CramMD5
					sendCommand("AUTH CRAM-MD5")

					' The challenge follows "+ ", so the first two characters are skipped before
					' base64 decoding; only the angle-bracket part of the decoded text is hashed.
					Dim decoded() As Byte = Convert.FromBase64String(Me.response_.Substring(2))
					Dim response As String = Encoding.ASCII.GetString(decoded)
					Dim i As Integer, j As Integer
					i = response.IndexOf("<")
					If i = -1 Then GoTo FormatError
					j = response.IndexOf(">")
					If j = -1 Then GoTo FormatError
					response = response.Substring(i, j - i + 1)

					' The password is the HMAC key; the reply is "name " plus the digest as
					' lowercase two-digit hex, base64-encoded as a whole.
					Dim hmac_md5 As New MimeVex.Mail.Encryption.Security.Cryptography.HMAC(New MD5CryptoServiceProvider, Encoding.Default.GetBytes(pass))
					Dim hash() As Byte = hmac_md5.ComputeHash(Encoding.ASCII.GetBytes(response))
					Dim sb As New StringBuilder()
					sb.Append(name + " ")
					Dim counter As Integer
					For counter = 0 To hash.Length - 1
						sb.Append([String].Format("{0:x2}", hash(counter)))
					Next
					Dim s As String = Convert.ToBase64String(Encoding.ASCII.GetBytes(sb.ToString))
					sendCommand(s)
					' Exit Select skips the FormatError label, which is reached only by the GoTo
					' jumps above.
					Exit Select
FormatError:
					Throw New POP3AuthenticationException("Error decoding CRAM-MD5 response.")

				Case Else
					' A rejected USER propagates as POP3ProtocolException; only a rejected PASS is
					' turned into POP3AuthenticationException.
					sendCommand("USER " + name)

					Try
						sendCommand("PASS " + pass)
					Catch e As POP3ProtocolException
						Throw New POP3AuthenticationException(response_)
					End Try
			End Select

		End Sub

		Public Sub Noop()
			sendCommand("NOOP")
		End Sub

		Public Sub Reset()
			sendCommand("RSET")
		End Sub

		''' <summary>
		''' Sends one command and reads its single-line reply with one recv of up to 4096 bytes into
		''' response_, which callers parse afterwards. response_ is cleared first so a failed
		''' exchange leaves no earlier reply in it. Transport errors become POP3ConnectionException,
		''' and any error after Cancel becomes POP3CancelException.
		''' </summary>
		Private Function sendCommand(ByVal str As String) As Integer
			response_ = ""
			Try
				proto_.send(str + Constants.vbCrLf, True)
				proto_.recv(response_, 4096)
				Log(response_)
				If Not response_.StartsWith("+") Then _
					Throw New POP3ProtocolException(response_)

				Return 0
			Catch e As POP3InnerException
				If cancelled_ Then Throw New POP3CancelException("Operation was cancelled.")
				Throw New POP3ConnectionException(e.Message, e)
			Catch e As System.Exception
				If cancelled_ Then Throw New POP3CancelException("Operation was cancelled.")
				Throw e
			End Try
		End Function

		Public Property LogFile() As String
			Get
				Return log_name_
			End Get
			Set(ByVal Value As String)
				log_name_ = Value
			End Set
		End Property

		''' <summary>
		''' Seconds to callers, milliseconds to the transport: setting 30 stores 30000 and reading
		''' returns 30; a non-positive transport value reads as 0.
		''' </summary>
		Public Property TimeOut() As Integer
			Get
				Dim i As Integer = proto_.GetTimeoutValue()
				If i <= 0 Then Return 0 Else Return i \ 1000
			End Get
			Set(ByVal Value As Integer)
				proto_.SetTimeoutValue(Value * 1000)
			End Set
		End Property

		''' <summary>
		''' banner_ is set by Connect and read by APOP; cancelled_ is set by Cancel and cleared by
		''' Connect.
		''' </summary>
		Private banner_ As String, cancelled_ As Boolean, log_name_ As String = "", proto_ As IPOP3Transport
		''' <summary>
		''' Holds the last reply line and is shared between sendCommand and the parsing methods.
		''' </summary>
		Private response_ As String = ""

	End Class
End Namespace

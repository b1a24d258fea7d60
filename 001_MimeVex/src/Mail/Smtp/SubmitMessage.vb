' Runs an SMTP client session: Transporter sends commands over an ISMTPTransport held in proto_
' and checks each numeric reply, throwing SMTPInnerException on any unexpected code. Connect must
' run first, because it reads the greeting and the EHLO reply and sets the f_ and g_ flags that
' sendMessage reads later. Authorize can then set authorized_, which adds AUTH= to MAIL FROM.
' sendMessage and relay each send one envelope and its DATA. close calls quit, which calls reset,
' and then closes the log file that the log callback opens lazily. NotSSLStreamer is a write-only
' ISMTPTransport over a plain Stream.
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports MimeVex.Mail.Common
Imports MimeVex.Mail.Encryption.Security.Cryptography
Imports MimeVex.Mail.Message.Build


Namespace Mail.Smtp

    ''' <summary>
    ''' A plain Exception subclass that only forwards a description and an optional inner exception.
    ''' </summary>
    Public Class CancelException : Inherits Exception
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub 'New
        Public Sub New(ByVal Description As String, ByVal Inner As Exception)
            MyBase.New(Description, Inner)
        End Sub 'New
    End Class 'CancelException

    ''' <summary>
    ''' A write-only transport: the send overloads write encoded bytes to the wrapped Stream, while
    ''' the connection, receive and timeout members are fixed stubs that return zero, False or
    ''' nothing.
    ''' </summary>
    Class NotSSLStreamer : Implements ISMTPTransport
        Private stream_ As Stream = Nothing
        Private encoding_ As Encoding
        Public Sub New(ByVal stream As Stream, ByVal encoding As Encoding)
            Me.stream_ = stream
            Me.encoding_ = encoding
        End Sub 'New

        ''' <summary>
        ''' After this call Flush does nothing, but every send overload throws until SetStream
        ''' supplies a stream again.
        ''' </summary>
        Public Sub clear()
            stream_ = Nothing
        End Sub 'clear
        Public Sub Flush() Implements ISMTPTransport.Flush
            If Not stream_ Is Nothing Then
                stream_.Flush()
            End If
        End Sub 'Flush
        Public Function GetTimeoutValue() As Integer Implements ISMTPTransport.GetTimeoutValue
            Return 0
        End Function 'GetTimeoutValue
        ''' <summary>
        ''' Because this always returns False, Transporter.relay and sendMessage reject this object
        ''' as Proto with "No connection."
        ''' </summary>
        Public Function IsConnected() As Boolean Implements ISMTPTransport.IsConnected
            Return False
        End Function 'IsConnected
        Public Sub SetStream(ByVal s As Stream)
            stream_ = s
        End Sub 'SetStream

        Public Function connect(ByVal str As String, ByVal port As Integer) As Long Implements ISMTPTransport.connect
            Return 0
        End Function 'connect

        Public Sub SetTimeoutValue(ByVal t As Integer) Implements ISMTPTransport.SetTimeoutValue
        End Sub 'SetTimeoutValue
        Public Sub Shutdown(ByVal s As SocketShutdown) Implements ISMTPTransport.Shutdown
        End Sub 'Shutdown
        Public Function StartedTLS() As Boolean Implements ISMTPTransport.StartedTLS
            Return False
        End Function 'StartedTLS
        Public Function Receive(ByVal bytes() As Byte, ByVal num As Integer, ByVal flags As SocketFlags) As Integer Implements ISMTPTransport.Receive
            Return 0
        End Function 'Receive
        ''' <summary>
        ''' Reads nothing: it always hands back Nothing and 0.
        ''' </summary>
        Public Function recv(ByRef str As String, ByVal num As Integer) As Integer Implements ISMTPTransport.recv
            str = Nothing
            Return 0
        End Function 'recv
        Public Sub Close() Implements ISMTPTransport.Close

        End Sub 'Close
        ''' <summary>
        ''' Encodes the text with the encoding given to the constructor. The Boolean argument is
        ''' ignored, and the return value is always 0.
        ''' </summary>
        Public Function send(ByVal str As String, ByVal b As Boolean) As Long Implements ISMTPTransport.send
            Dim s() As Byte = encoding_.GetBytes(str)
            stream_.Write(s, 0, s.Length)
            Return 0
        End Function 'send

        ''' <summary>
        ''' Writes the first num bytes, so num must not exceed the array length or Stream.Write
        ''' throws.
        ''' </summary>
        Public Function send(ByVal bytes() As Byte, ByVal num As Integer) As Long Implements ISMTPTransport.send
            stream_.Write(bytes, 0, num)
            Return 0
        End Function 'send

        ''' <summary>
        ''' Uses the caller's encoding instead of encoding_.
        ''' </summary>
        Public Function send(ByVal str As String, ByVal b As Boolean, ByVal encoding As System.Text.Encoding) As Long Implements ISMTPTransport.send
            Dim s() As Byte = encoding.GetBytes(str)
            stream_.Write(s, 0, s.Length)
            Return 0
        End Function 'send

        Public Sub SetWriteToLog(ByVal o As Object) Implements ISMTPTransport.SetWriteToLog

        End Sub 'SetWriteToLog
        Public Function ActiveProtocol(ByVal i As Integer) As Integer Implements ISMTPTransport.ActiveProtocol
            Return 2
        End Function 'ActiveProtocol
        Public Sub quit()
            Close()
        End Sub 'quit

    End Class 'NotSSLStreamer

    ''' <summary>
    ''' Holds one SMTP session. The flags set by Connect and Authorize persist across later
    ''' sendMessage calls on the same instance.
    ''' </summary>
    Class Transporter

        ''' <summary>
        ''' The nested Try/Finally blocks close the log writer and the log file even if quit throws.
        ''' Errors from stream_.Close are swallowed, including the case where no log file was ever
        ''' opened.
        ''' </summary>
        Public Sub close()
            Try
                quit()
            Finally
                Try
                    If Not writer_ Is Nothing Then
                        writer_.Close()
                    End If
                Finally
                    Try
                        stream_.Close()
                    Catch
                    End Try
                End Try
            End Try
        End Sub 'close

        Friend Function sendCommand(ByVal command As String) As String
            Return sendCommand(command, False)
        End Function 'sendCommand
        ''' <summary>
        ''' When noresponse is True, the command is written without a flush and "" is returned, so
        ''' the caller must read the reply later. Any exception raised here is replaced by an
        ''' SMTPInnerException with a generic message.
        ''' </summary>
        Private Function sendCommand(ByVal command As String, ByVal noresponse As Boolean) As String
            Try
                proto_.send(command, True)
                If noresponse Then
                    Return ""
                End If
                proto_.Flush()
                Dim result_ As String = Nothing
                proto_.recv(result_, 1500)
                Return result_
            Catch
                Throw New SMTPInnerException("Error communicating with socket")
            End Try
        End Function 'sendCommand
        ''' <summary>
        ''' Runs the AUTH LOGIN exchange. It requires a 334 reply first and a 235 reply at the end,
        ''' and throws on anything else.
        ''' </summary>
        Private Function Auth(ByVal name As String, ByVal password As String) As Integer
            Dim response As String = sendCommand("AUTH LOGIN" + ControlChars.CrLf)
            If Not response.StartsWith("334") Then
                Throw New SMTPInnerException(response)
            End If
            ' The base64 text is sent without a line end. The following sendCommand(CrLf) ends the
            ' line and reads the server's reply.
            proto_.send(Utils.base64(name), True)
            response = sendCommand(ControlChars.CrLf)
            proto_.send(Utils.base64(password), True)
            response = sendCommand(ControlChars.CrLf)
            If response.StartsWith("235") Then
                authorized_ = True
                Return 0
            Else
                Throw New SMTPInnerException(response)
            End If
        End Function 'Auth

        ''' <summary>
        ''' Always returns 0, because failures surface as exceptions from Cram or Auth. Any other
        ''' mode leaves authorized_ unchanged.
        ''' </summary>
        Public Function Authorize(ByVal mode As SMTPAuthMode, ByVal account As String, ByVal password As String) As Integer
            If mode = SMTPAuthMode.CramMD5 AndAlso Cram(account, password) = 0 Then
                authorized_ = True
            End If
            If mode = SMTPAuthMode.AuthLogin AndAlso Auth(account, password) = 0 Then
                authorized_ = True
            End If
            Return 0
        End Function 'Authorize

        ''' <summary>
        ''' Runs the AUTH CRAM-MD5 exchange. It decodes the challenge from the 334 reply, answers
        ''' with the name plus a hex digest, and expects 235.
        ''' </summary>
        Private Function Cram(ByVal name As String, ByVal password As String) As Integer
            Dim response As String = sendCommand("AUTH CRAM-MD5" + ControlChars.CrLf)
            If Not response.StartsWith("334") Then
                Throw New SMTPInnerException(response)
            End If
            ' Expects "334 " followed by base64 text and a two-character line end. For a
            ' 30-character reply, Substring(4, 24) keeps characters 4 through 27.
            Dim decoded() As Byte = Convert.FromBase64String(response.Substring(4, response.Length - 6))
            Dim decoded_string As String = Encoding.ASCII.GetString(decoded)
            ' The challenge is the text from the first "<" to the first ">", inclusive. If either
            ' marker is missing, control falls through to the decoding error below.
            Dim start As Integer = decoded_string.IndexOf("<")
            If start <> -1 Then
                Dim [end] As Integer = decoded_string.IndexOf(">")
                If [end] <> -1 Then
                    decoded_string = decoded_string.Substring(start, [end] - start + 1)
                    ' The HMAC is keyed with the password bytes in Encoding.Default. Each digest
                    ' byte becomes two lowercase hex digits after the name and a space, so a
                    ' 16-byte MD5 digest gives 32 hex characters. The whole line is then
                    ' base64-encoded.
                    Dim hasher As New HMAC(New System.Security.Cryptography.MD5CryptoServiceProvider, System.Text.Encoding.Default.GetBytes(password))
                    Dim digest_hash() As Byte = hasher.ComputeHash(Encoding.ASCII.GetBytes(decoded_string))
                    Dim b As New StringBuilder
                    b.Append(name + " ")
                    Dim i As Integer
                    For i = 0 To digest_hash.Length - 1
                        b.Append(String.Format("{0:x2}", digest_hash(i)))
                    Next i
                    Dim besub As String = Convert.ToBase64String(Encoding.ASCII.GetBytes(b.ToString))
                    response = sendCommand(besub + ControlChars.CrLf)
                    If Not response.StartsWith("235") Then
                        Throw New SMTPInnerException(response)
                    Else
                        Return 0
                    End If
                End If
            End If
            Throw New SMTPInnerException("Error decoding CRAM-MD5 response")
        End Function 'Cram

        ''' <summary>
        ''' Replaces the transport with a fresh NotSSL and registers the log callback again. Errors
        ''' from closing the old transport are ignored.
        ''' </summary>
        Private Sub reset()
            Try
                proto_.Close()
            Catch
            End Try
            proto_ = New NotSSL
            proto_.SetWriteToLog(New WriteToLog(AddressOf Me.log))
        End Sub 'reset

        ''' <summary>
        ''' Sends QUIT only while connected and ignores any failure. reset always runs afterwards,
        ''' so a Proto assigned earlier is discarded.
        ''' </summary>
        Public Sub quit()
            Try
                If proto_.IsConnected Then
                    sendCommand("QUIT" + ControlChars.CrLf, False)
                End If
            Catch
            End Try
            reset()
        End Sub 'quit
        ''' <summary>
        ''' Relays a file that already holds the message, using the same MAIL FROM, RCPT TO and DATA
        ''' sequence as sendMessage but without pipelining or extra parameters.
        ''' </summary>
        Public Sub relay(ByVal name As String, ByVal from As String, ByVal [to] As String)
            If Not proto_.IsConnected Then
                Throw New SMTPInnerException("No connection.")
            End If
            Dim info As New FileInfo(name)
            Dim response As String = sendCommand("MAIL FROM:<" + Utils.trim(from) + ">" + ControlChars.CrLf, False)
            If Not response.StartsWith("250") Then
                Throw New SMTPInnerException(response)
            End If
            Dim s As String
            ' Recipients are separated by commas and each one is trimmed. The first RCPT rejected
            ' with a code other than 250 or 251 aborts the relay.
            For Each s In [to].Split(New Char() {","c})
                response = sendCommand("RCPT TO:<" + Utils.trim(s) + ">" + ControlChars.CrLf, False)
                If Not response.StartsWith("250") AndAlso Not response.StartsWith("251") Then
                    Throw New SMTPInnerException(response)
                End If
            Next s
            response = sendCommand("DATA" + ControlChars.CrLf)
            If Not response.StartsWith("354") Then
                Throw New SMTPInnerException(response)
            End If
            Dim size As Long = 0
            Utils.sendFile(name, proto_, Nothing, size, 0)
            ' The leading CrLf keeps the terminating dot on a line of its own even if the content
            ' did not end with a line break.
            response = sendCommand(ControlChars.CrLf + "." + ControlChars.CrLf, False)
            If Not response.StartsWith("250") Then
                Throw New SMTPInnerException(response)
            End If
        End Sub 'relay

        ''' <summary>
        ''' Always returns 0, and every rejection throws. Before the DATA command, size gains 40 per
        ''' recipient without pipelining, then 10, then 90. For 3 recipients this gives 220 without
        ''' pipelining and 100 with it. size is then passed to WriteBody.
        ''' </summary>
        Public Function sendMessage(ByVal pmessage As MimeMessage, ByVal i As Integer, ByVal opt As Options) As Integer
            If Not proto_.IsConnected Then
                Throw New SMTPInnerException("No connection.")
            End If
            Dim size As Long = 0
            ' Rewinds all four enumerators. MoveNext makes From.Current the first sender, whose
            ' address goes into MAIL FROM.
            pmessage.Recipients.Reset()
            pmessage.From.Reset()
            pmessage.BodyParts.Reset()
            pmessage.Attachments.Reset()
            pmessage.From.MoveNext()
            Dim msg As New StringBuilder(1500)
            msg.Append("MAIL FROM:<" + DirectCast(pmessage.From.Current, Addressee).EmailAddress + ">")
            ' AUTH= is added only after a successful Authorize, and only when the NoAuthInFrom
            ' option bit is clear.
            If Me.authorized_ AndAlso (pmessage.Options And OptionFlags.NoAuthInFrom) = 0 Then
                msg.Append(" AUTH=<" + DirectCast(pmessage.From.Current, Addressee).EmailAddress + ">")
            End If
            ' DSN parameters are added only when f_ was set by a 250 EHLO reply and options were
            ' supplied. RET= follows ReturnFlags, and ENVID= carries DSNID.
            If Me.f_ AndAlso Not opt Is Nothing Then
                If CInt(opt.ReturnFlags) <> 0 OrElse opt.DSNID.Length > 0 Then
                    msg.Append(" ")
                    If opt.ReturnFlags = DSNReturnFlags.Header Then
                        msg.Append("RET=HDRS")
                    ElseIf opt.ReturnFlags = DSNReturnFlags.Message Then
                        msg.Append("RET=FULL")
                    End If
                    If opt.ReturnFlags = DSNReturnFlags.Default AndAlso opt.DSNID.Length > 0 Then
                        msg.Append(" ")
                    End If
                    If opt.DSNID.Length > 0 Then
                        msg.Append("ENVID=" + opt.DSNID)
                    End If
                End If
            End If
            msg.Append(ControlChars.CrLf)
            ' When pipelining is active, sendCommand returns "" without reading a reply, so the
            ' reply check below is skipped. The replies are read together later.
            Dim response As String = Me.sendCommand(msg.ToString, If(opt.Pipelining, Me.g_, False))
            If opt.Pipelining = False OrElse Not Me.g_ Then
                If Not response.StartsWith("250") Then
                    Throw New SMTPInnerException(response)
                End If
            End If
            Dim recipient As Addressee
            For Each recipient In pmessage.Recipients
                response = Me.sendCommand("RCPT TO:<" + Utils.trim(recipient.EmailAddress) + ">" + ControlChars.CrLf, If(opt.Pipelining, Me.g_, False))
                If opt.Pipelining = False OrElse Not Me.g_ Then
                    If Not response.StartsWith("250") AndAlso Not response.StartsWith("251") Then
                        Throw New SMTPInnerException(response)
                    End If
                    size += 40
                End If
            Next recipient
            size += 10
            ' With pipelining, one flush sends the buffered commands. The replies are then read in
            ' order: first the MAIL FROM reply, which must be 250, then one reply per RCPT.
            If opt.Pipelining AndAlso Me.g_ Then
                Me.proto_.Flush()
                Me.proto_.recv(response, 1500)
                If Not response.StartsWith("250") Then
                    Throw New SMTPInnerException(response)
                End If
                Dim replyCount As Integer = 0
                Dim recipientCount As Integer = pmessage.Recipients.Count
                ' Expects exactly one reply per recipient sent in the loop above, in the same
                ' order, each with code 250 or 251.
                While replyCount < recipientCount
                    Me.proto_.recv(response, 1500)
                    If Not response.StartsWith("250") AndAlso Not response.StartsWith("251") Then
                        Throw New SMTPInnerException(response)
                    End If
                    replyCount += 1
                End While
            End If
            response = Me.sendCommand("DATA" + ControlChars.CrLf)
            If Not response.StartsWith("354") Then
                Throw New SMTPInnerException(response)
            End If
            size += 90
            ' The recipient loop left the enumerators at their end. They are rewound to the same
            ' state they had before the envelope, so WriteHeaders and WriteBody start from the
            ' first entries.
            pmessage.Recipients.Reset()
            pmessage.From.Reset()
            pmessage.BodyParts.Reset()
            pmessage.Attachments.Reset()
            pmessage.From.MoveNext()
            pmessage.WriteHeaders(Me.proto_, Nothing)
            pmessage.WriteBody(Me.proto_, Nothing, size, 0)
            ' CrLf, dot, CrLf ends the DATA section, and the server must confirm it with 250.
            response = Me.sendCommand("" + ControlChars.CrLf + "." + ControlChars.CrLf, False)
            If Not response.StartsWith("250") Then
                Throw New SMTPInnerException(response)
            End If
            Return 0
        End Function 'sendMessage

        ''' <summary>
        ''' Shuts down both directions of the transport without sending QUIT.
        ''' </summary>
        Public Sub Shutdown()
            proto_.Shutdown(SocketShutdown.Both)
        End Sub 'Shutdown

        Public ReadOnly Property Connected() As Boolean
            Get
                Return proto_.IsConnected
            End Get
        End Property 'Connected

        ''' <summary>
        ''' Starts with a NotSSL transport that is wired to the log callback.
        ''' </summary>
        Public Sub New()
            proto_ = New NotSSL
            proto_.SetWriteToLog(New WriteToLog(AddressOf Me.log))
        End Sub 'New

        Private log_filename_ As String = Nothing
        Private stream_ As FileStream
        Private writer_ As StreamWriter
        ''' <summary>
        ''' Bare CrLf strings are never logged. The file is opened in append mode on first use, with
        ''' ReadWrite sharing, and only when LogFile is set and non-empty. All errors are swallowed,
        ''' and the return value is always 0.
        ''' </summary>
        Private Function log(ByVal str As String) As Long
            If str <> ControlChars.CrLf AndAlso Not log_filename_ Is Nothing Then
                Try
                    If stream_ Is Nothing AndAlso log_filename_.Length > 0 Then
                        stream_ = New FileStream(log_filename_, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                        writer_ = New StreamWriter(stream_)
                        writer_.AutoFlush = True
                        writer_.NewLine = ControlChars.CrLf
                    End If
                    ' Text without its own CrLf gets a line end added. Text that already contains
                    ' CrLf is written as-is, so line ends are not doubled.
                    If str.IndexOf(ControlChars.CrLf) = -1 Then
                        writer_.WriteLine(str)
                    Else
                        writer_.Write(str)
                    End If
                    writer_.Flush()
                Catch
                End Try
            End If
            Return 0
        End Function 'log

        Public Property LogFile() As String
            Get
                Return log_filename_
            End Get
            Set(ByVal Value As String)
                log_filename_ = Value
            End Set
        End Property 'LogFile
        ''' <summary>
        ''' The setter does not register the log callback, so a transport assigned here logs only if
        ''' the caller set that up.
        ''' </summary>
        Public Property Proto() As ISMTPTransport
            Get
                Return proto_
            End Get
            Set(ByVal Value As ISMTPTransport)
                proto_ = Value
            End Set
        End Property 'Proto
        ''' <summary>
        ''' Logs the attempt, connects, and then checks the 220 greeting unless the transport
        ''' reports StartedTLS. Always returns 0, and failures throw.
        ''' </summary>
        Public Function Connect(ByVal server As String, ByVal port As Integer, ByVal domain As String, ByVal i As Integer) As Integer
            log("Connecting to server " + server + ". Port: " + port.ToString + " " + DateTime.Now.ToString)
            proto_.connect(server, port)
            Dim response As String = ""
            If Not proto_.StartedTLS Then
                proto_.recv(response, 1500)
                If Not response.StartsWith("220") Then
                    Throw New SMTPInnerException("Bad welcome response from server: " + response)
                End If
            End If
            proto_.send("EHLO " + domain + ControlChars.CrLf, True)
            proto_.recv(response, 1500)
            ' A 250 reply to EHLO sets f_. The word PIPELINING anywhere in that reply also sets
            ' g_, which enables batched commands in sendMessage.
            If response.StartsWith("250") Then
                f_ = True
                If response.IndexOf("PIPELINING") <> -1 Then
                    g_ = True
                End If
            Else
                ' Falls back to HELO when EHLO is not answered with 250. In that case f_ and g_
                ' keep whatever values they already had.
                proto_.send("HELO " + domain + ControlChars.CrLf, True)
                proto_.recv(response, 1500)
                If Not response.StartsWith("250") Then
                    Throw New SMTPInnerException("Bad HELO response from server: " + response)
                End If
            End If
            Return 0
        End Function 'Connect

        Private proto_ As ISMTPTransport
        Private authorized_ As Boolean = False
        Private f_ As Boolean = False
        Private g_ As Boolean = False

        ''' <summary>
        ''' The transport stores milliseconds, while this property uses seconds. The getter divides
        ''' positive values with integer division, so 2500 becomes 2, and returns zero or negative
        ''' values unchanged. The setter multiplies by 1000, so 30 becomes 30000.
        ''' </summary>
        Public Property Timeout() As Integer
            Get
                Dim i As Integer = proto_.GetTimeoutValue
                If i > 0 Then
                    i = i \ 1000
                End If
                Return i
            End Get
            Set(ByVal Value As Integer)
                proto_.SetTimeoutValue(Value * 1000)
            End Set
        End Property 'Timeout
    End Class 'Transporter

End Namespace 'MimeVex.Mail.Smtp

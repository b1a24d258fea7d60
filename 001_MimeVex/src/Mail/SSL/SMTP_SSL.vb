' Carries an SMTP session over a TLS socket, secured either from the start or by a STARTTLS
' upgrade of a plain connection, as the constructor flag chooses. connect resolves the host, opens
' the socket and reads the 220 greeting, and in STARTTLS mode it also switches the same socket to
' TLS before returning; recv and send throw until a connection exists. Replies are read line by
' line through the single StreamReader in reader_, while commands go straight to the socket.
' OnVerify decides on certificates using the host name that connect stores, and each step reports
' to the optional logger_ delegate.
Imports System.Net
Imports System.Net.Sockets
Imports MimeVex.Mail.Smtp
Imports Security = MimeVex.Mail.Encryption.Security


Namespace Mail.SSL
Public Class SMTP_SSL
  Implements ISMTPTransport

  Private options_ As Security.Ssl.SecurityOptions
  Private socket_ As Security.Ssl.SecureSocket
  Private logger_ As WriteToLog = Nothing
  Private stream_ As Security.Ssl.SecureNetworkStream = Nothing
  Private startedTLS_ As Boolean = False
  Private server_ As String = Nothing
  ' One reader per connection, so replies read ahead (pipelining) are kept.
  Private reader_ As IO.StreamReader = Nothing

  Public Sub New()
    Me.New(True)
  End Sub


  ''' <summary>
  ''' Leaving Protocol at None makes connect talk plain text first and upgrade with STARTTLS, while
  ''' False sets Tls1 so the connection is secured as soon as it opens. Manual verification sends
  ''' every certificate decision to OnVerify.
  ''' </summary>
  Public Sub New(ByVal starttls As Boolean)
    options_ = New Security.Ssl.SecurityOptions(Security.Ssl.SecureProtocol.None)
    options_.AllowedAlgorithms = Security.Ssl.SslAlgorithms.SECURE_CIPHERS
    options_.Entity = Security.Ssl.ConnectionEnd.Client
    options_.VerificationType = Security.Ssl.CredentialVerification.Manual
    options_.Verifier = New MimeVex.Mail.Encryption.Security.Ssl.CertVerifyEventHandler(AddressOf Me.OnVerify)
    options_.Flags = Security.Ssl.SecurityFlags.Default
    If starttls = False Then
      options_.Protocol = Security.Ssl.SecureProtocol.Tls1
    End If

    'Build our secure socket to the SSL server
    socket_ = New Security.Ssl.SecureSocket(AddressFamily.InterNetwork, _
           SocketType.Stream, ProtocolType.Tcp, options_)
  End Sub

  ''' <summary>
  ''' Logs each certificate in the chain, then verifies the chain against server_, which connect
  ''' assigns before the socket connects. The connection is accepted only when the status is
  ''' ValidCertificate; any other status sets e.Valid to False.
  ''' </summary>
  Friend Sub OnVerify(ByVal socket As Security.Ssl.SecureSocket, _
                      ByVal remote As Security.Certificates.Certificate, _
                      ByVal chain As Security.Certificates.CertificateChain, _
                      ByVal e As Security.Ssl.VerifyEventArgs)
    Dim list As Security.Certificates.Certificate() = chain.GetCertificates()
    For i As Integer = 0 To list.Length - 1
      If Not logger_ Is Nothing Then
        logger_(list(i).ToString(True))
      End If
    Next

    Dim status As Security.Certificates.CertificateStatus = chain.VerifyChain(server_, _
        Security.Certificates.AuthType.Server)
    If Not logger_ Is Nothing Then
      logger_(status.ToString())
    End If
    e.Valid = (status = Security.Certificates.CertificateStatus.ValidCertificate)
  End Sub

  Public Function ActiveProtocol(ByVal dummy As Integer) As Integer Implements ISMTPTransport.ActiveProtocol
    Return 2
  End Function

  Public Sub Close() Implements ISMTPTransport.Close
    socket_.Close()
  End Sub

  ''' <summary>
  ''' Returns 0 on success. Every failure ends as an SMTPInnerException, including the
  ''' SSLConnectionException thrown for a bad greeting or a refused STARTTLS, and the detail of that
  ''' failure goes only to the logger.
  ''' </summary>
  Public Function connect(ByVal server As String, ByVal port As Integer) As Long Implements ISMTPTransport.connect
    Dim dns As System.Net.IPHostEntry = Nothing
    server_ = server
    Try
      dns = System.Net.Dns.GetHostByName(server)
      If dns Is Nothing Then
        If Not logger_ Is Nothing Then
          logger_("DNS Error GetHostByName" & vbCrLf)
        End If
        Throw New SMTPInnerException("DNS Error GetHostByName")
      End If
    Catch e As Exception
      Throw New SMTPInnerException("DNS Error GetHostByName", e)
    End Try

    Dim remote As System.Net.IPEndPoint = Nothing
    Try
      remote = New IPEndPoint(dns.AddressList(0), port)
      If remote Is Nothing Then
        If Not logger_ Is Nothing Then
          logger_("IPEndPoint Error. " & vbCrLf)
        End If
        Throw New SMTPInnerException("Error invalid IPEndPoint")
      End If
    Catch e As ArgumentException
      If Not logger_ Is Nothing Then
        logger_("IPEndPoint error. " & e.ToString() & vbCrLf)
      End If
      Throw New SMTPInnerException("Error invalid IPEndPoint")
    End Try

    Try
      socket_.CommonName = server
      socket_.Connect(remote)
      stream_ = New Security.Ssl.SecureNetworkStream(socket_)

      ' Protocol None is the STARTTLS mode. The greeting and the STARTTLS command travel
      ' unencrypted, and only a 220 reply lets ChangeSecurityProtocol switch this socket to TLS1;
      ' the stream_ and reader_ built over the socket stay in use afterwards.
      If options_.Protocol = Security.Ssl.SecureProtocol.None Then
        Dim str As String = ""
        recv(str, 1200)
        If (str.StartsWith("220") = False) Then
          Throw New SSLConnectionException("Error performing handshake.")
        End If

        send("STARTTLS" & vbCrLf, True)
        recv(str, 1200)
        If str.StartsWith("220") Then
          startedTLS_ = True
          options_.Protocol = Security.Ssl.SecureProtocol.Tls1
          socket_.ChangeSecurityProtocol(Me.options_)
        Else
          Throw New SSLConnectionException("Error TLS not active or supported." + str)
        End If
      Else
        ' Implicit TLS: the greeting comes over the secured connection.
        Dim str As String = ""
        recv(str, 1200)
        If (str.StartsWith("220") = False) Then
          Throw New SSLConnectionException("Bad welcome response from server: " + str)
        End If
        ' startedTLS_ becomes True only after a 220 greeting, so StartedTLS reports False when
        ' connect failed.
        startedTLS_ = True
      End If
      Return 0
    Catch e As Exception
      If Not logger_ Is Nothing Then
        logger_("Error connecting to server. " + e.ToString() & vbCrLf)
      End If
      Throw New SMTPInnerException("Error connecting to server.")
    End Try
  End Function

  Public Sub Flush() Implements ISMTPTransport.Flush
    If stream_ Is Nothing = False Then
      stream_.Flush()
    End If
  End Sub

  ''' <summary>
  ''' Reports only the send timeout. SetTimeoutValue gives send and receive the same value, so the
  ''' two agree when they are set through this class.
  ''' </summary>
  Public Function GetTimeoutValue() As Integer Implements ISMTPTransport.GetTimeoutValue
    Return Convert.ToInt32(socket_.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout))
  End Function


  Public Function IsConnected() As Boolean Implements ISMTPTransport.IsConnected
    If Not socket_ Is Nothing AndAlso socket_.Connected Then
      Return True
    End If
    Return False
  End Function

  Public Function Receive(ByVal buffer As Byte(), ByVal count As Integer, ByVal flags As SocketFlags) As Integer Implements ISMTPTransport.Receive
    Return socket_.Receive(buffer, count, flags)
  End Function

  ''' <summary>
  ''' Collects one complete SMTP reply, which may span several lines. A line whose fourth character
  ''' is "-" announces another line, and the first line without it ends the reply. Example:
  ''' "250-SIZE" then "250 OK" gives str = "250-SIZE\r\n250 OK\r\n". amount only sizes the
  ''' StringBuilder, and the return value is always 0.
  ''' </summary>
  Public Function recv(ByRef str As String, ByVal amount As Integer) As Integer Implements ISMTPTransport.recv
    If socket_.Connected = False Then
      Throw New SMTPInnerException("Socket not connected. Either you did not call connect or the connection was closed.")
    End If

    Try
      Dim sb As New Text.StringBuilder(CInt(Fix(amount * 1.5)))
      If reader_ Is Nothing Then reader_ = New IO.StreamReader(stream_)
      Dim stream_reader As IO.StreamReader = reader_

      Dim header As String = stream_reader.ReadLine()
      If header Is Nothing Then
        Throw New SMTPInnerException("Error receiving data from socket. ")
      End If
      ' A single empty line before the reply is skipped; a second one would be taken as the reply.
      If header.Length <= 0 Then header = stream_reader.ReadLine()

      While True
        sb.Append(header)
        sb.Append(vbCrLf)

        ' A line of three characters or fewer, such as a bare "250", ends the reply.
        If header.Length > 3 AndAlso header.Substring(3, 1) = "-" Then
          ' If the connection closes mid-reply, ReadLine returns Nothing and header.Length then
          ' throws, and the catch below reports this as an SMTPInnerException.
          header = stream_reader.ReadLine()
          Continue While
        Else
          str = sb.ToString()
          If Not logger_ Is Nothing Then
            logger_(str)
          End If
          Exit While
        End If
      End While
      Return 0
    Catch e As Exception
      If Not logger_ Is Nothing Then
        logger_("Error receiving data from socket. " + e.ToString())
      End If
      Throw New SMTPInnerException("Error receiving data from socket.", e)
    End Try
  End Function

  Public Function send(ByVal str As String, ByVal bLog As Boolean) As Long Implements ISMTPTransport.send
    Return send(str, bLog, System.Text.Encoding.Default)
  End Function

  ''' <summary>
  ''' Sends raw bytes without the connection check or logging of the string overloads, and rethrows
  ''' failures unchanged. It returns the byte count the socket accepted.
  ''' </summary>
  Public Function send(ByVal buffer As Byte(), ByVal count As Integer) As Long Implements ISMTPTransport.send
    Try
      Return socket_.Send(buffer, count, SocketFlags.None)
    Catch e As Exception
      If Not logger_ Is Nothing Then
        logger_("Error sending data to socket. " + e.ToString())
      End If
      Throw e
    End Try
  End Function

  ''' <summary>
  ''' With bLog False the text is still sent but kept out of the log. The result is the number of
  ''' bytes the socket sent.
  ''' </summary>
  Public Function send(ByVal str As String, ByVal bLog As Boolean, ByVal encoding As System.Text.Encoding) As Long Implements ISMTPTransport.send
    If socket_.Connected = False Then
      Throw New SMTPInnerException("Socket not connected. Either you did not call connect or the connection was closed.")
    End If
    Try
      Dim bytes() As Byte = encoding.GetBytes(str.ToCharArray())

      If Not logger_ Is Nothing Then
        If bLog = True Then
          logger_(str)
        End If
      End If

      Return socket_.Send(bytes, 0, bytes.Length, SocketFlags.None)
    Catch e As Exception
      If Not logger_ Is Nothing Then
        logger_("Error sending data to socket. " + e.ToString())
      End If
      Throw New SMTPInnerException("Error writing to socket.", e)
    End Try
  End Function

  Public Sub SetTimeoutValue(ByVal t As Integer) Implements ISMTPTransport.SetTimeoutValue
    socket_.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, t)
    socket_.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, t)
  End Sub

  ''' <summary>
  ''' The object must be a WriteToLog delegate, or Nothing to turn logging off; any other type makes
  ''' CType throw.
  ''' </summary>
  Public Sub SetWriteToLog(ByVal logger As Object) Implements ISMTPTransport.SetWriteToLog
    logger_ = CType(logger, WriteToLog)
  End Sub

  Public Sub Shutdown(ByVal how As SocketShutdown) Implements ISMTPTransport.Shutdown
    socket_.Shutdown(how)
  End Sub

  Public Function StartedTLS() As Boolean Implements ISMTPTransport.StartedTLS
    Return startedTLS_
  End Function

End Class
End Namespace

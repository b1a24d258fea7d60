Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports MimeVex.Mail.Smtp
Imports MimeVex.Mail.Pop3

Namespace Mail
    ''' <summary>
    ''' Plain TCP transport for SMTP and POP3. Bytes read ahead of a line stay in one buffer per
    ''' connection, so pipelined replies and a following Receive lose nothing.
    ''' </summary>
    Friend Class NotSSL
        Implements ISMTPTransport, IPOP3Transport

        Private socket_ As Socket = Nothing
        Private logger_ As WriteToLog = Nothing
        Private timeout_ As Integer = 0
        ''' <summary>
        ''' Bytes that readLine receives past the end of a line stay here. start_ is the next unread
        ''' byte and count_ is how many remain. Receive drains the same buffer, so the two readers
        ''' never lose data between them.
        ''' </summary>
        Private buffer_(4095) As Byte
        Private start_ As Integer = 0
        Private count_ As Integer = 0

        ' Exceptions of the core methods are wrapped by each interface's own methods.
        Private Sub coreConnect(ByVal server As String, ByVal port As Integer)
            ' Only the first resolved address is tried.
            Dim dns As IPHostEntry = System.Net.Dns.GetHostByName(server)
            If dns Is Nothing OrElse dns.AddressList.Length = 0 Then
                Throw New Exception("DNS Error GetHostByName")
            End If
            Dim remote As New IPEndPoint(dns.AddressList(0), port)
            socket_ = New Socket(remote.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            ' The timeout is set before Connect, so it also covers the connect and the first
            ' reply. If no timeout is stored yet, SetTimeoutValue applies one later.
            If timeout_ > 0 Then applyTimeout()
            ' The read-ahead buffer is emptied for each new connection, so bytes from an earlier
            ' session cannot become part of this one.
            start_ = 0
            count_ = 0
            socket_.Connect(remote)
        End Sub

        Private Sub applyTimeout()
            socket_.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, timeout_)
            socket_.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, timeout_)
        End Sub

        Private Function connected() As Boolean
            Return socket_ IsNot Nothing AndAlso socket_.Connected
        End Function

        ' One line without its line end; Nothing when the connection closed first.
        Private Function readLine() As String
            ' Bytes are taken from the buffer, which is refilled only when empty. An LF ends the
            ' line and a CR just before it is dropped. If the peer closes in mid-line, the partial
            ' line is returned. Nothing comes back only when the connection closes before any
            ' byte.
            Dim line As New IO.MemoryStream
            Do
                If count_ = 0 Then
                    start_ = 0
                    count_ = socket_.Receive(buffer_, 0, buffer_.Length, SocketFlags.None)
                    If count_ <= 0 Then
                        count_ = 0
                        If line.Length = 0 Then Return Nothing
                        Exit Do
                    End If
                End If
                Dim b As Byte = buffer_(start_)
                start_ += 1
                count_ -= 1
                If b = 10 Then Exit Do
                line.WriteByte(b)
            Loop
            Dim bytes() As Byte = line.ToArray()
            Dim n As Integer = bytes.Length
            If n > 0 AndAlso bytes(n - 1) = 13 Then n -= 1
            Return Encoding.Default.GetString(bytes, 0, n)
        End Function

        Private Function coreRecv() As String
            If Not connected() Then
                Throw New Exception("Socket not connected. Either you did not call connect or the connection was closed.")
            End If
            Dim sb As New StringBuilder
            Dim line As String = readLine()
            If line Is Nothing Then Throw New Exception("Error receiving data from socket. ")
            ' One empty line before a reply is skipped, such as a stray CRLF left over from
            ' earlier data.
            If line.Length = 0 Then line = readLine()
            Do
                If line Is Nothing Then Throw New Exception("Error receiving data from socket. ")
                sb.Append(line)
                sb.Append(ControlChars.CrLf)
                ' A '-' in the fourth character marks a continuation line. For example, "250-SIZE
                ' 1000" keeps reading and "250 OK" ends the reply. A line of three or fewer
                ' characters always ends it. Each line is stored again with CRLF.
                If line.Length > 3 AndAlso line.Chars(3) = "-"c Then
                    line = readLine()
                Else
                    Exit Do
                End If
            Loop
            Dim str As String = sb.ToString()
            ' The whole reply is logged once, after the last line.
            If logger_ IsNot Nothing Then logger_(str)
            Return str
        End Function

        Private Function coreSend(ByVal bytes() As Byte, ByVal count As Integer) As Long
            If Not connected() Then
                Throw New Exception("Socket not connected. Either you did not call connect or the connection was closed.")
            End If
            ' The result is the count that Socket.Send reports for this single call.
            Return socket_.Send(bytes, 0, count, SocketFlags.None)
        End Function

        Private Function coreSend(ByVal str As String, ByVal bLog As Boolean, ByVal encoding As Encoding) As Long
            Dim bytes() As Byte = encoding.GetBytes(str)
            ' The text is logged before it is encoded and sent, and only when the caller asks with
            ' bLog.
            If bLog AndAlso logger_ IsNot Nothing Then logger_(str)
            Return coreSend(bytes, bytes.Length)
        End Function

        Public Function ActiveProtocol(ByVal i As Integer) As Integer Implements ISMTPTransport.ActiveProtocol
            ' The plain transport returns 0 whatever i is.
            Return 0
        End Function

        Public Sub Close() Implements ISMTPTransport.Close, IPOP3Transport.Close
            If socket_ IsNot Nothing Then
                ' socket_ is set to Nothing, so connected() is False afterwards and the core
                ' methods throw until the next connect.
                socket_.Close()
                socket_ = Nothing
            End If
            ' Unread read-ahead bytes are discarded. start_ is reset on the next refill.
            count_ = 0
        End Sub

        ''' <summary>
        ''' This does nothing, because data goes straight to Socket.Send without any local write
        ''' buffer.
        ''' </summary>
        Public Sub Flush() Implements ISMTPTransport.Flush, IPOP3Transport.Flush
        End Sub

        Public Function GetTimeoutValue() As Integer Implements ISMTPTransport.GetTimeoutValue, IPOP3Transport.GetTimeoutValue
            Return timeout_
        End Function

        Public Sub SetTimeoutValue(ByVal t As Integer) Implements ISMTPTransport.SetTimeoutValue, IPOP3Transport.SetTimeoutValue
            ' The value is stored first so a later coreConnect uses it, and it is applied at once
            ' to a live socket.
            timeout_ = t
            If socket_ IsNot Nothing Then applyTimeout()
        End Sub

        Public Function IsConnected() As Boolean Implements ISMTPTransport.IsConnected
            Return connected()
        End Function

        ''' <summary>
        ''' Bytes already read ahead by recv come first.
        ''' </summary>
        Public Function Receive(ByVal buffer() As Byte, ByVal count As Integer, ByVal flags As SocketFlags) As Integer Implements ISMTPTransport.Receive, IPOP3Transport.Receive
            ' Read-ahead bytes come back alone, even when count is larger. For example, with 10
            ' bytes buffered and count 4096 the result is 10, so callers must keep calling. flags
            ' is ignored on this path.
            If count_ > 0 Then
                Dim n As Integer = Math.Min(count, count_)
                Array.Copy(buffer_, start_, buffer, 0, n)
                start_ += n
                count_ -= n
                Return n
            End If
            Return socket_.Receive(buffer, count, flags)
        End Function

        Public Sub SetWriteToLog(ByVal logger As Object) Implements ISMTPTransport.SetWriteToLog, IPOP3Transport.SetWriteToLog
            ' The object must be a WriteToLog delegate or Nothing, or CType throws.
            logger_ = CType(logger, WriteToLog)
        End Sub

        Public Sub Shutdown(ByVal how As SocketShutdown) Implements ISMTPTransport.Shutdown, IPOP3Transport.Shutdown
            ' Shutdown is skipped when there is no connected socket, so it can be called after
            ' Close.
            If connected() Then socket_.Shutdown(how)
        End Sub

        Public Function StartedTLS() As Boolean Implements ISMTPTransport.StartedTLS
            ' This transport never switches to TLS.
            Return False
        End Function

#Region "SMTP"
        ''' <summary>
        ''' The result is 0 on success. A failure is logged with its full text and rethrown as
        ''' SMTPInnerException, with the original as the inner exception.
        ''' </summary>
        Public Function connect(ByVal server As String, ByVal port As Integer) As Long Implements ISMTPTransport.connect
            Try
                coreConnect(server, port)
                Return 0
            Catch e As Exception
                If logger_ IsNot Nothing Then logger_("Error connecting to server. " & e.ToString())
                Throw New SMTPInnerException("Error connecting to server.", e)
            End Try
        End Function

        ''' <summary>
        ''' amount is not used. str receives a whole reply, continuation lines included, and the
        ''' result is 0.
        ''' </summary>
        Public Function recv(ByRef str As String, ByVal amount As Integer) As Integer Implements ISMTPTransport.recv
            Try
                str = coreRecv()
                Return 0
            Catch e As Exception
                Throw New SMTPInnerException("Error receiving data from socket.", e)
            End Try
        End Function

        Public Function send(ByVal str As String, ByVal bLog As Boolean) As Long Implements ISMTPTransport.send
            ' Encoding.Default is used when no encoding is given.
            Return send(str, bLog, Encoding.Default)
        End Function

        Public Function send(ByVal buffer() As Byte, ByVal count As Integer) As Long Implements ISMTPTransport.send
            Try
                Return coreSend(buffer, count)
            Catch e As Exception
                Throw New SMTPInnerException("Error writing to socket.", e)
            End Try
        End Function

        Public Function send(ByVal str As String, ByVal bLog As Boolean, ByVal encoding As Encoding) As Long Implements ISMTPTransport.send
            Try
                Return coreSend(str, bLog, encoding)
            Catch e As Exception
                Throw New SMTPInnerException("Error writing to socket.", e)
            End Try
        End Function
#End Region

#Region "POP3"
        ''' <summary>
        ''' The POP3 methods are Private and reachable only through IPOP3Transport. They share the
        ''' core methods with SMTP and differ only in wrapping failures as POP3InnerException.
        ''' </summary>
        Private Function pop3Connect(ByVal server As String, ByVal port As Integer) As Long Implements IPOP3Transport.connect
            Try
                coreConnect(server, port)
                Return 0
            Catch e As Exception
                If logger_ IsNot Nothing Then logger_("Error connecting to server. " & e.ToString())
                Throw New POP3InnerException("Error connecting to server.", e)
            End Try
        End Function

        ''' <summary>
        ''' amount is ignored here too. The whole reply arrives in str.
        ''' </summary>
        Private Function pop3Recv(ByRef str As String, ByVal amount As Integer) As Integer Implements IPOP3Transport.recv
            Try
                str = coreRecv()
                Return 0
            Catch e As Exception
                Throw New POP3InnerException("Error receiving data from socket.", e)
            End Try
        End Function

        Private Function pop3Send(ByVal str As String, ByVal bLog As Boolean) As Long Implements IPOP3Transport.send
            Return pop3Send(str, bLog, Encoding.Default)
        End Function

        Private Function pop3Send(ByVal buffer() As Byte, ByVal count As Integer) As Long Implements IPOP3Transport.send
            Try
                Return coreSend(buffer, count)
            Catch e As Exception
                Throw New POP3InnerException("Error writing to socket.", e)
            End Try
        End Function

        Private Function pop3Send(ByVal str As String, ByVal bLog As Boolean, ByVal encoding As Encoding) As Long Implements IPOP3Transport.send
            Try
                Return coreSend(str, bLog, encoding)
            Catch e As Exception
                Throw New POP3InnerException("Error writing to socket.", e)
            End Try
        End Function
#End Region
    End Class
End Namespace

Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Namespace Mail.Imap
    ''' <summary>
    ''' Its only member is Tls; BasicInterface ignores the value passed.
    ''' </summary>
    Public Enum SSLProtocol
        Tls
    End Enum

    ''' <summary>
    ''' Connection the IMAP client talks through; a caller may supply its own TLS/SSL one.
    ''' Timeouts are in milliseconds; StartedTLS True means the greeting has been read.
    ''' </summary>
    Public Interface IIMAPSSL
        Function ActiveProtocol(ByVal protocol As SSLProtocol) As Integer
        Sub Close()
        Function connect(ByVal server As String, ByVal port As Integer) As Long
        Function GetTimeoutValue() As Integer
        Sub SetTimeoutValue(ByVal t As Integer)
        ''' <summary>The same reader for the whole connection.</summary>
        Function getReader() As StreamReader
        Function IsConnected() As Boolean
        ''' <summary>
        ''' BasicInterface ignores amount and hands back one whole line with CRLF.
        ''' </summary>
        Function recv(ByRef str As String, ByVal amount As Integer) As Integer
        Function send(ByVal str As String, ByVal bLog As Boolean) As Long
        Function send(ByVal buffer() As Byte, ByVal count As Integer) As Long
        Function send(ByVal str As String, ByVal bLog As Boolean, ByVal encoding As Encoding) As Long
        Sub Shutdown(ByVal how As SocketShutdown)
        Function StartedTLS() As Boolean
    End Interface

    ''' <summary>
    ''' Plain TCP connection. Replies are read through one reader that maps each byte to one
    ''' character (KOI8-R), so literal sizes count bytes.
    ''' </summary>
    Friend Class BasicInterface
        Implements IIMAPSSL

        Private socket_ As Socket = Nothing
        Private stream_ As NetworkStream = Nothing
        ''' <summary>
        ''' Created once per connection and handed out by getReader; all replies must be read
        ''' through it, because a second reader over stream_ would miss bytes it has already
        ''' buffered.
        ''' </summary>
        Private reader_ As StreamReader = Nothing
        ''' <summary>
        ''' Kept so a value set before connect reaches the socket once it exists; 0, the default,
        ''' applies nothing.
        ''' </summary>
        Private timeout_ As Integer = 0

        Public Function ActiveProtocol(ByVal protocol As SSLProtocol) As Integer Implements IIMAPSSL.ActiveProtocol
            ' A plain connection never switches protocol; 0 is returned and nothing changes.
            Return 0
        End Function

        Public Sub Close() Implements IIMAPSSL.Close
            ' Fields are cleared so IsConnected reports False afterwards and a later connect
            ' builds a new socket, stream and reader.
            If socket_ IsNot Nothing Then socket_.Close()
            socket_ = Nothing
            stream_ = Nothing
            reader_ = Nothing
        End Sub

        Public Function connect(ByVal server As String, ByVal port As Integer) As Long Implements IIMAPSSL.connect
            Try
                ' Only the first address of the lookup is tried; a failure there is not retried on
                ' the others.
                Dim entry As System.Net.IPHostEntry = System.Net.Dns.GetHostByName(server)
                Dim remote As New System.Net.IPEndPoint(entry.AddressList(0), port)
                socket_ = New Socket(remote.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                ' Runs after the socket exists so SetTimeoutValue can apply a timeout set earlier,
                ' before Connect blocks.
                If timeout_ > 0 Then SetTimeoutValue(timeout_)
                socket_.Connect(remote)
                ' ownsSocket False: the stream never closes the socket; Close does that through
                ' socket_.
                stream_ = New NetworkStream(socket_, False)
                reader_ = New StreamReader(stream_, Encoding.GetEncoding("KOI8-R"))
                Return 0
            Catch e As Exception
                ' Any failure, from the DNS lookup to the connect, surfaces as IMAP4InnerException
                ' with the original as inner exception.
                Throw New IMAP4InnerException("Error connecting to server. " & e.Message, e)
            End Try
        End Function

        Public Function GetTimeoutValue() As Integer Implements IIMAPSSL.GetTimeoutValue
            Return timeout_
        End Function

        Public Sub SetTimeoutValue(ByVal t As Integer) Implements IIMAPSSL.SetTimeoutValue
            timeout_ = t
            If socket_ IsNot Nothing Then
                ' Both timeouts are in milliseconds; a read that times out makes ReadLine throw,
                ' and recv wraps that error.
                socket_.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, t)
                socket_.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, t)
            End If
        End Sub

        Public Function getReader() As StreamReader Implements IIMAPSSL.getReader
            Return reader_
        End Function

        Public Function IsConnected() As Boolean Implements IIMAPSSL.IsConnected
            Return socket_ IsNot Nothing AndAlso socket_.Connected
        End Function

        Public Function recv(ByRef str As String, ByVal amount As Integer) As Integer Implements IIMAPSSL.recv
            If Not IsConnected() Then Throw New IMAP4InnerException("Socket not connected.")
            Try
                ' ReadLine strips the line ending and accepts CR, LF or CRLF, so every line comes
                ' back ending in CRLF.
                Dim line As String = reader_.ReadLine()
                ' Nothing means the server closed the stream; this IOException is wrapped below
                ' like any other read error.
                If line Is Nothing Then Throw New IOException("Connection closed.")
                str = line & ControlChars.CrLf
                Return 0
            Catch e As IMAP4InnerException
                Throw
            Catch e As Exception
                Throw New IMAP4InnerException("Error receiving data from socket.", e)
            End Try
        End Function

        Public Function send(ByVal str As String, ByVal bLog As Boolean) As Long Implements IIMAPSSL.send
            Return send(str, bLog, Encoding.Default)
        End Function

        Public Function send(ByVal buffer() As Byte, ByVal count As Integer) As Long Implements IIMAPSSL.send
            If Not IsConnected() Then Throw New IMAP4InnerException("Socket not connected.")
            Try
                ' Writes go straight to the socket while replies arrive through reader_; the count
                ' the socket accepted is returned.
                Return socket_.Send(buffer, 0, count, SocketFlags.None)
            Catch e As Exception
                Throw New IMAP4InnerException("Error writing to socket.", e)
            End Try
        End Function

        Public Function send(ByVal str As String, ByVal bLog As Boolean, ByVal encoding As Encoding) As Long Implements IIMAPSSL.send
            ' The count passed on is the encoded length, not str.Length, so characters encoded in
            ' several bytes are counted right.
            Dim bytes() As Byte = encoding.GetBytes(str)
            Return send(bytes, bytes.Length)
        End Function

        Public Sub Shutdown(ByVal how As SocketShutdown) Implements IIMAPSSL.Shutdown
            If IsConnected() Then socket_.Shutdown(how)
        End Sub

        Public Function StartedTLS() As Boolean Implements IIMAPSSL.StartedTLS
            ' BasicInterface returns False in every state.
            Return False
        End Function
    End Class
End Namespace

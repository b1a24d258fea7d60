Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text
Imports MimeVex.Mail.Imap

''' <summary>
''' A caller-written TLS transport for IMAP.Connect(server, port, obj), as the IIMAPSSL interface
''' invites: SslStream over TCP, greeting read during connect.
''' </summary>
Public Class ImapsTransport
    Implements IIMAPSSL

    ''' <summary>
    ''' Owns the TCP connection; Close and Shutdown act on it, and IsConnected reports its state.
    ''' </summary>
    Private client_ As TcpClient
    ''' <summary>
    ''' Wraps the TCP stream; every byte written and read goes through TLS.
    ''' </summary>
    Private ssl_ As SslStream
    ''' <summary>
    ''' Reads decoded text lines from the TLS stream for both recv and the caller's own reads.
    ''' </summary>
    Private reader_ As StreamReader
    Private timeout_ As Integer
    ''' <summary>
    ''' Becomes True only after the handshake succeeds and the greeting has been read.
    ''' </summary>
    Private started_ As Boolean

    ''' <summary>
    ''' The protocol argument is ignored and 0 is returned; connect always requests TLS 1.2.
    ''' </summary>
    Public Function ActiveProtocol(ByVal protocol As SSLProtocol) As Integer Implements IIMAPSSL.ActiveProtocol
        Return 0
    End Function

    Public Sub Close() Implements IIMAPSSL.Close
        If client_ IsNot Nothing Then client_.Close()
    End Sub

    ''' <summary>
    ''' The receive timeout comes from whatever SetTimeoutValue stored before this call. The
    ''' handshake checks the certificate against the server name, and the greeting is consumed here,
    ''' so the client's first read is a command response.
    ''' </summary>
    Public Function connect(ByVal server As String, ByVal port As Integer) As Long Implements IIMAPSSL.connect
        client_ = New TcpClient(server, port)
        client_.ReceiveTimeout = timeout_
        ssl_ = New SslStream(client_.GetStream(), False)
        ' Nothing means no client certificates are offered, and False turns off the revocation
        ' check.
        ssl_.AuthenticateAsClient(server, Nothing, Security.Authentication.SslProtocols.Tls12, False)
        ' KOI8-R is a single-byte code page, so every received byte becomes exactly one character.
        reader_ = New StreamReader(ssl_, Encoding.GetEncoding("KOI8-R"))
        If Not reader_.ReadLine().StartsWith("* OK") Then Throw New IOException("no greeting")
        started_ = True
        Return 0
    End Function

    Public Function GetTimeoutValue() As Integer Implements IIMAPSSL.GetTimeoutValue
        Return timeout_
    End Function

    Public Sub SetTimeoutValue(ByVal t As Integer) Implements IIMAPSSL.SetTimeoutValue
        timeout_ = t
    End Sub

    Public Function getReader() As StreamReader Implements IIMAPSSL.getReader
        Return reader_
    End Function

    Public Function IsConnected() As Boolean Implements IIMAPSSL.IsConnected
        Return client_ IsNot Nothing AndAlso client_.Connected
    End Function

    ''' <summary>
    ''' ReadLine strips the line end, so CRLF is appended again; amount is not used, and exactly one
    ''' line is returned.
    ''' </summary>
    Public Function recv(ByRef str As String, ByVal amount As Integer) As Integer Implements IIMAPSSL.recv
        str = reader_.ReadLine() & vbCrLf
        Return 0
    End Function

    ''' <summary>
    ''' String sends without an explicit encoding use Encoding.Default.
    ''' </summary>
    Public Function send(ByVal str As String, ByVal bLog As Boolean) As Long Implements IIMAPSSL.send
        Return send(str, bLog, Encoding.Default)
    End Function

    ''' <summary>
    ''' Writes straight to the TLS stream and reports the full count as sent.
    ''' </summary>
    Public Function send(ByVal buffer() As Byte, ByVal count As Integer) As Long Implements IIMAPSSL.send
        ssl_.Write(buffer, 0, count)
        Return count
    End Function

    Public Function send(ByVal str As String, ByVal bLog As Boolean, ByVal encoding As Encoding) As Long Implements IIMAPSSL.send
        Dim b As Byte() = encoding.GetBytes(str)
        Return send(b, b.Length)
    End Function

    Public Sub Shutdown(ByVal how As SocketShutdown) Implements IIMAPSSL.Shutdown
        client_.Client.Shutdown(how)
    End Sub

    Public Function StartedTLS() As Boolean Implements IIMAPSSL.StartedTLS
        Return started_
    End Function
End Class

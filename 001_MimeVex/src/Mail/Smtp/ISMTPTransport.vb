Imports System.Net.Sockets
Imports System.Text

Namespace Mail.Smtp
    ''' <summary>
    ''' Connection the SMTP code talks through: a plain socket, a TLS socket or a file/stream writer.
    ''' Timeouts are in milliseconds; recv reads one whole reply.
    ''' </summary>
    Public Interface ISMTPTransport
        Function ActiveProtocol(ByVal i As Integer) As Integer
        Sub Close()
        Function connect(ByVal server As String, ByVal port As Integer) As Long
        Sub Flush()
        Function GetTimeoutValue() As Integer
        Function IsConnected() As Boolean
        Function Receive(ByVal buffer() As Byte, ByVal count As Integer, ByVal flags As SocketFlags) As Integer
        Function recv(ByRef str As String, ByVal amount As Integer) As Integer
        Function send(ByVal str As String, ByVal bLog As Boolean) As Long
        Function send(ByVal buffer() As Byte, ByVal count As Integer) As Long
        Function send(ByVal str As String, ByVal bLog As Boolean, ByVal encoding As Encoding) As Long
        Sub SetTimeoutValue(ByVal t As Integer)
        Sub SetWriteToLog(ByVal logger As Object)
        Sub Shutdown(ByVal how As SocketShutdown)
        Function StartedTLS() As Boolean
    End Interface
End Namespace

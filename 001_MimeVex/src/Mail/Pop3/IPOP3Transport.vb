Imports System.Net.Sockets
Imports System.Text

Namespace Mail.Pop3
    ''' <summary>
    ''' Connection the POP3 code talks through (plain or TLS). Timeouts are in milliseconds.
    ''' </summary>
    Public Interface IPOP3Transport
        Sub Close()
        ''' <summary>
        ''' In NotSSL this returns 0 on success and throws POP3InnerException on failure.
        ''' </summary>
        Function connect(ByVal server As String, ByVal port As Integer) As Long
        Sub Flush()
        Function GetTimeoutValue() As Integer
        ''' <summary>
        ''' In NotSSL, bytes already read ahead by recv come back first, and possibly fewer than
        ''' count.
        ''' </summary>
        Function Receive(ByVal buffer() As Byte, ByVal count As Integer, ByVal flags As SocketFlags) As Integer
        ''' <summary>
        ''' In NotSSL, str receives a complete reply with CRLF after each line.
        ''' </summary>
        Function recv(ByRef str As String, ByVal amount As Integer) As Integer
        Function send(ByVal str As String, ByVal bLog As Boolean) As Long
        Function send(ByVal buffer() As Byte, ByVal count As Integer) As Long
        Function send(ByVal str As String, ByVal bLog As Boolean, ByVal encoding As Encoding) As Long
        Sub SetTimeoutValue(ByVal t As Integer)
        ''' <summary>
        ''' In NotSSL, the argument must be a WriteToLog delegate or Nothing.
        ''' </summary>
        Sub SetWriteToLog(ByVal logger As Object)
        Sub Shutdown(ByVal how As SocketShutdown)
    End Interface
End Namespace

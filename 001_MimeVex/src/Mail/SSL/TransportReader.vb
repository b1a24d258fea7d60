Imports System.Net.Sockets
Imports MimeVex.Mail.Pop3

Namespace Mail.SSL
    ''' <summary>
    ''' Splits what a POP3 transport receives into CRLF-terminated lines.
    ''' </summary>
    Friend Class TransportReader
        Private proto_ As IPOP3Transport
        Private buffer_ As New BufferSplitter
        Private eof_ As Boolean = False

        Public Sub New(ByVal proto As IPOP3Transport)
            proto_ = proto
        End Sub

        ' Receives until the buffer holds a whole line or the connection ends; -1 when nothing is left.
        Private Function fill() As Integer
            Dim buf(4095) As Byte
            Do
                Dim i As Integer = buffer_.IndexOfNewLine()
                If i <> -1 Then Return i
                If eof_ Then Return -1
                Dim n As Integer = proto_.Receive(buf, buf.Length, SocketFlags.None)
                If n <= 0 Then
                    eof_ = True
                Else
                    buffer_.Grow(buf, n)
                End If
            Loop
        End Function

        ''' <summary>
        ''' The next line without its CRLF, Nothing at the end of the data.
        ''' </summary>
        Public Function GetLine() As String
            Dim i As Integer = fill()
            If i = -1 Then
                If buffer_.Length = 0 Then Return Nothing
                Return buffer_.ShiftToString(buffer_.Length)
            End If
            Dim s As String = buffer_.ShiftToString(i)
            buffer_.Shift(2)
            Return s
        End Function

        ''' <summary>
        ''' The next line with its CRLF; empty at the end of the data.
        ''' </summary>
        Public Function GetBytes() As Byte()
            Dim i As Integer = fill()
            If i = -1 Then Return buffer_.Shift(buffer_.Length)
            Return buffer_.Shift(i + 2)
        End Function
    End Class
End Namespace

Imports System.IO
Imports System.Text

Namespace Mail.Message.Parse
    ''' <summary>
    ''' Buffered line reader over a seekable stream. Position is the byte offset after the last line
    ''' returned; setting it seeks the stream there and drops the buffer.
    ''' </summary>
    Friend Class MessageStream
        Private stream_ As Stream
        Private buffer_(8191) As Byte
        Private bufStart_ As Long = 0
        Private bufCount_ As Integer = 0
        Private pos_ As Long = 0

        Public Sub New(ByVal stream As Stream)
            stream_ = stream
            pos_ = stream.Position
            bufStart_ = pos_
        End Sub

        Public ReadOnly Property Stream() As Stream
            Get
                Return stream_
            End Get
        End Property

        Public ReadOnly Property Length() As Long
            Get
                Return stream_.Length
            End Get
        End Property

        Public Property Position() As Long
            Get
                Return pos_
            End Get
            Set(ByVal value As Long)
                stream_.Position = value
                pos_ = value
                bufStart_ = value
                bufCount_ = 0
            End Set
        End Property

        ' The byte at pos_, or -1 at the end.
        Private Function byteAt() As Integer
            If pos_ < bufStart_ OrElse pos_ >= bufStart_ + bufCount_ Then
                stream_.Position = pos_
                bufStart_ = pos_
                bufCount_ = stream_.Read(buffer_, 0, buffer_.Length)
                If bufCount_ <= 0 Then
                    bufCount_ = 0
                    Return -1
                End If
            End If
            Return buffer_(CInt(pos_ - bufStart_))
        End Function

        Public Function peek() As Integer
            Return byteAt()
        End Function

        ''' <summary>
        ''' The next line without CR/LF, Nothing at the end of the stream.
        ''' </summary>
        Public Function GetLine() As String
            Dim b As Integer = byteAt()
            If b = -1 Then Return Nothing
            Dim line As New MemoryStream
            Do While b <> -1
                pos_ += 1
                If b = 10 Then Exit Do
                line.WriteByte(CByte(b))
                b = byteAt()
            Loop
            Dim n As Integer = CInt(line.Length)
            Dim bytes() As Byte = line.GetBuffer()
            If n > 0 AndAlso bytes(n - 1) = 13 Then n -= 1
            Return Encoding.Default.GetString(bytes, 0, n)
        End Function

        ''' <summary>
        ''' Copies count bytes from Position to out.
        ''' </summary>
        Public Sub write(ByVal count As Integer, ByVal out As Stream)
            Position = pos_
            Dim buf(8191) As Byte
            Do While count > 0
                Dim n As Integer = stream_.Read(buf, 0, Math.Min(buf.Length, count))
                If n <= 0 Then Exit Do
                out.Write(buf, 0, n)
                count -= n
                pos_ += n
            Loop
            out.Flush()
            Position = pos_
        End Sub
    End Class
End Namespace

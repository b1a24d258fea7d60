' Accumulates bytes in a growable array and splits them off the front one CR LF line at a time.
' Callers append with Grow, find the line end with IndexOfNewLine, then remove that prefix with
' Shift or ShiftToString. Every change replaces buffer_ with a new array instead of resizing it in
' place.
Imports System.Text

Namespace Mail.SSL
Friend Class BufferSplitter
  Private buffer_ As Byte()

  Public Sub New()
    buffer_ = New Byte(-1) {}
  End Sub

  Public Sub New(ByVal data As Byte())
    buffer_ = New Byte(data.Length - 1) {}
    data.CopyTo(buffer_, 0)
  End Sub

  Public Sub Empty()
    buffer_ = New Byte(-1) {}
  End Sub

  Public Function GetBuffer() As Byte()
    Return buffer_
  End Function

  ''' <summary>
  ''' Appends only the first num_bytes of bytes_to_append, so a partly filled receive buffer can be
  ''' passed, and returns Me so calls chain.
  ''' </summary>
  Public Function Grow(ByVal bytes_to_append As Byte(), ByVal num_bytes As Integer) As BufferSplitter
    Dim total As Long = buffer_.Length + num_bytes
    Dim grown(CInt(total) - 1) As Byte
    buffer_.CopyTo(grown, 0)
    For i As Integer = 0 To num_bytes - 1
      grown(buffer_.Length + i) = bytes_to_append(i)
    Next
    buffer_ = grown
    Return Me
  End Function

  ''' <summary>
  ''' Returns the index of the CR in the first CR LF pair, or -1 when there is none, including for
  ''' buffers shorter than two bytes.
  ''' </summary>
  Public Function IndexOfNewLine() As Integer
    For i As Integer = 0 To buffer_.Length - 2
      If buffer_(i) = 13 AndAlso buffer_(i + 1) = 10 Then
        Return i
      End If
    Next
    Return -1
  End Function

  ''' <summary>
  ''' Example: with "OK\r\nX" buffered, Shift(4) returns the bytes of "OK\r\n" and leaves "X";
  ''' bytes_to_shift must not exceed Length.
  ''' </summary>
  Public Function Shift(ByVal bytes_to_shift As Integer) As Byte()
    Dim remaining As Integer = buffer_.Length - bytes_to_shift
    Dim shifted(bytes_to_shift - 1) As Byte
    Dim i As Integer
    For i = 0 To bytes_to_shift - 1
      shifted(i) = buffer_(i)
    Next
    Dim rest(remaining - 1) As Byte
    For j As Integer = 0 To remaining - 1
      rest(j) = buffer_(j + bytes_to_shift)
    Next
    buffer_ = rest
    Return shifted
  End Function

  Public Function ShiftToString(ByVal bytes_to_shift As Integer) As String
    Dim sb As New StringBuilder(bytes_to_shift * 2)
    Dim shifted As Byte() = Shift(bytes_to_shift)
    sb.Append(Encoding.Default.GetChars(shifted, 0, shifted.Length))
    Return sb.ToString()
  End Function

  Public Overrides Function ToString() As String
    Dim sb As New StringBuilder(buffer_.Length)
    Dim enc As Encoding = Encoding.Default
    sb.Append(enc.GetChars(buffer_, 0, buffer_.Length))
    Return sb.ToString()
  End Function

  Default Public ReadOnly Property Item(ByVal index As Integer) As Byte
    Get
      Return buffer_(index)
    End Get
  End Property

  Public ReadOnly Property Length() As Integer
    Get
      Return buffer_.Length
    End Get
  End Property

End Class
End Namespace

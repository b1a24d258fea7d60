Imports System.Text

Namespace Common.Dns
    ''' <summary>
    ''' A domain name: dotted text, or length-prefixed labels on the wire. Reading follows
    ''' compression pointers, whose offsets count from the start of the message bytes.
    ''' </summary>
    Public Class DnsName
        ''' <summary>
        ''' Never Nothing, because the Name setter turns Nothing into an empty string, which stands
        ''' for the root name.
        ''' </summary>
        Private m_name As String = String.Empty

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        ''' <summary>
        ''' index and count move past the name as stored (a pointer takes 2 bytes).
        ''' </summary>
        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            Dim labels As New List(Of String)
            Dim position As Integer = index
            Dim jumped As Boolean = False
            Dim jumps As Integer = 0
            ' The number of bytes this name takes at its original place: everything up to and
            ' including the first pointer, or up to the zero octet if no pointer comes first.
            Dim consumed As Integer = 0

            Do
                If position >= bytes.Length Then Throw New DnsException("The domain name is truncated.")
                Dim length As Integer = bytes(position)
                ' When the top two bits are set, the byte starts a pointer whose 14-bit offset is
                ' the low six bits followed by the next byte. For example, C0 0C jumps to offset
                ' 12, and from 3 w w w C0 0C the name consumes 6 bytes.
                If (length And &HC0) = &HC0 Then
                    If position + 1 >= bytes.Length Then Throw New DnsException("The domain name is truncated.")
                    If Not jumped Then consumed = position - index + 2
                    jumped = True
                    jumps += 1
                    ' The cap on jumps stops a pointer that leads back into itself from looping
                    ' forever.
                    If jumps > 127 Then Throw New DnsException("The domain name has a compression loop.")
                    position = ((length And &H3F) << 8) Or bytes(position + 1)
                ElseIf length = 0 Then
                    If Not jumped Then consumed = position - index + 1
                    Exit Do
                Else
                    ' Needs one byte beyond the label for the next length, so a label that ends at
                    ' the last byte is treated as truncated.
                    If position + length >= bytes.Length Then Throw New DnsException("The domain name is truncated.")
                    labels.Add(Encoding.ASCII.GetString(bytes, position + 1, length))
                    position += length + 1
                End If
            Loop

            ' A name with no labels, only the zero octet, becomes the empty string.
            m_name = String.Join(".", labels.ToArray())
            index += consumed
            count -= consumed
        End Sub

        ''' <summary>
        ''' Labels followed by a zero octet, without compression.
        ''' </summary>
        Public Function ToByteArray() As Byte()
            ' For example, a.bc becomes 1 a 2 b c 0, six bytes, and an empty name gives the single
            ' zero octet. An empty label, as in a..b, or a label longer than 63 bytes throws.
            Dim bytes As New List(Of Byte)
            If m_name.Length > 0 Then
                For Each label As String In m_name.Split("."c)
                    Dim labelBytes() As Byte = Encoding.ASCII.GetBytes(label)
                    If labelBytes.Length = 0 OrElse labelBytes.Length > 63 Then
                        Throw New DnsException("Invalid label in the domain name " & m_name)
                    End If
                    bytes.Add(CByte(labelBytes.Length))
                    bytes.AddRange(labelBytes)
                Next
            End If
            bytes.Add(0)
            Return bytes.ToArray()
        End Function

        Public Overrides Function ToString() As String
            Return m_name
        End Function

        ''' <summary>
        ''' Dotted; a trailing dot is ignored.
        ''' </summary>
        Public Property Name() As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If value.EndsWith(".") Then value = value.Substring(0, value.Length - 1)
                m_name = value
            End Set
        End Property
    End Class
End Namespace

' Holds a bit sequence as a string of '0'/'1' characters in val: addBits appends to it, the two
' getters cut bits from the front or back into s, and BitsToInt reads s, so s only reflects the
' most recent cut.
Namespace Barcode.Aztec
    Friend Class BitString
        Public s As String
        Public tmp As String
        Public val As String

        ''' <summary>
        ''' Appends the low bits of valueI, most significant first: addBits(5, 4) adds "0101".
        ''' </summary>
        Public Sub addBits(ByVal valueI As Integer, ByVal bits As Integer)
            For i As Integer = bits - 1 To 0 Step -1
                Dim mask As Integer = CInt(Fix(Math.Pow(2, i)))
                If (valueI And mask) = 0 Then
                    val &= "0"
                Else
                    val &= "1"
                End If
            Next
        End Sub

        ''' <summary>
        ''' Takes bits from the front, and if too few remain, takes them all and pads with '1': val
        ''' "101" with bits 6 gives "101111", which is 47.
        ''' </summary>
        Public Function getAndRemoveBits(ByVal bits As Integer) As Integer
            If val Is Nothing Then
                Return 1
            End If
            If bits < val.Length Then
                s = val.Substring(0, bits)
                val = val.Substring(bits, val.Length - bits)
            Else
                s = CStr(val.Clone())
                val = ""
                While s.Length < bits
                    s &= "1"
                End While
            End If
            Return BitsToInt()
        End Function

        ''' <summary>
        ''' Takes bits from the back without padding: val "110010" with bits 2 returns 2 and leaves
        ''' "1100".
        ''' </summary>
        Public Function getAndRemoveBitsFILO(ByVal bits As Integer) As Integer
            If val Is Nothing Then
                Return 0
            End If
            If bits < val.Length Then
                s = val.Substring(val.Length - bits, bits)
                val = val.Substring(0, val.Length - bits)
            Else
                s = CStr(val.Clone())
                val = ""
            End If
            Return BitsToInt()
        End Function

        Public Function getLength() As Integer
            If val Is Nothing Then
                Return 0
            End If
            Return val.Length
        End Function

        Public Sub Init()
            val = ""
        End Sub

        Public Function BitsToInt() As Integer
            Dim chars As Char() = s.ToCharArray()
            Dim result As Integer = 0
            For i As Integer = 0 To s.Length - 1
                ' Subtracting 48 turns '0' into 0 and '1' into 1, so each step shifts the result
                ' left by one bit and adds the next.
                result = 2 * result + AscW(chars(i)) - 48
            Next
            Return result
        End Function
    End Class
End Namespace

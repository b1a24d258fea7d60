Imports System.IO

Namespace Crypto
    ''' <summary>
    ''' Members count up from zero: Rijndael 0, RC2 1, TripleDES 2, BlowFish 3. A stored number
    ''' therefore maps to a member by position, and reordering the members changes that mapping.
    ''' </summary>
    Public Enum AlgorithmTypes
        Rijndael = 0
        RC2
        TripleDES
        BlowFish
    End Enum

    ''' <summary>
    ''' ASCII is 0 and UniCode is 1, so a CharSet field that is never assigned reads as ASCII.
    ''' </summary>
    Public Enum CharSet
        ASCII = 0
        UniCode
    End Enum

    ''' <summary>
    ''' The operation an asynchronous call runs; None marks a synchronous call.
    ''' </summary>
    Friend Enum AsyncMethods
        ''' <summary>
        ''' Zero is the default of any field of this enum, so a field that is never set reads as a
        ''' synchronous call.
        ''' </summary>
        None = 0
        MemoryEncrypt
        MemoryDecrypt
        StreamEncrypt
        StreamDecrypt
        FileEncrypt
        FileDecrypt
    End Enum

    ''' <summary>
    ''' Key and Percent are set only by the constructor and never change afterwards. Percent is
    ''' stored as given, with no range check.
    ''' </summary>
    Public Class EventPercentComplete

        Private _key As Object
        Private _percent As Integer

        Public Sub New(ByVal key As Object, ByVal percent As Integer)
            _key = key
            _percent = percent
        End Sub

        Public ReadOnly Property Key() As Object
            Get
                Return Me._key
            End Get
        End Property

        Public ReadOnly Property Percent() As Integer
            Get
                Return Me._percent
            End Get
        End Property

    End Class

    Public Delegate Sub EventErrorEventHandler(ByVal sender As Object, ByVal e As EventError)
    Public Delegate Sub EventPasswordValidationEventHandler(ByVal sender As Object, ByVal e As EventPasswordValidation)
    Public Delegate Sub EventPercentCompleteEventHandler(ByVal sender As Object, ByVal e As EventPercentComplete)
    Public Delegate Sub EventCompleteEventHandler(ByVal sender As Object, ByVal e As EventComplete)

    ''' <summary>
    ''' CRC-32 (polynomial &amp;HEDB88320). A result can be handed back in to go on over the next
    ''' chunk, so chunked values equal the one-shot value.
    ''' </summary>
    Friend NotInheritable Class CRC

        Private Shared ReadOnly table As UInteger() = BuildTable()

        ''' <summary>
        ''' Each entry is its byte value run through eight shift steps, XORing in the polynomial
        ''' whenever the bit shifted out is 1. For example, 128 shifts seven times down to 1, then
        ''' the eighth step gives &amp;HEDB88320; entry 0 stays 0.
        ''' </summary>
        Private Shared Function BuildTable() As UInteger()
            Dim t(255) As UInteger
            For n As UInteger = 0 To 255UI
                Dim c As UInteger = n
                For k As Integer = 0 To 7
                    If (c And 1UI) <> 0 Then
                        c = &HEDB88320UI Xor (c >> 1)
                    Else
                        c = c >> 1
                    End If
                Next
                t(CInt(n)) = c
            Next
            Return t
        End Function

        Public Shared Function CalculateCrc32(ByVal bytes As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer
            Return CalculateCrc32(bytes, offset, count, 0)
        End Function

        Public Shared Function CalculateCrc32(ByVal bytes As Byte(), ByVal offset As Integer, ByVal count As Integer, ByVal crc As Integer) As Integer
            ' The signed value is reinterpreted bit for bit through its bytes, which avoids the
            ' overflow a conversion of a negative number would raise. It is then inverted, which
            ' undoes the final inversion of an earlier result, so the register carries on where it
            ' stopped.
            Dim c As UInteger = BitConverter.ToUInt32(BitConverter.GetBytes(crc), 0) Xor &HFFFFFFFFUI
            ' With count 0 the loop does not run and the two inversions cancel, so the crc passed
            ' in comes back unchanged.
            For i As Integer = offset To offset + count - 1
                ' The low byte of the register XOR the input byte picks the table entry, which is
                ' then XORed with the register shifted right by eight bits.
                c = table(CInt((c Xor bytes(i)) And &HFFUI)) Xor (c >> 8)
            Next
            ' Results at or above &H80000000 come back as negative Integers.
            Return BitConverter.ToInt32(BitConverter.GetBytes(c Xor &HFFFFFFFFUI), 0)
        End Function

        ''' <summary>
        ''' Reads length bytes from offset; the caller puts the position back.
        ''' </summary>
        Public Shared Function CalculateCrc32(ByVal stream As Stream, ByVal offset As Long, ByVal length As Long) As Integer
            ' A stream that cannot seek is read from wherever it currently stands.
            If stream.CanSeek Then stream.Position = offset
            Dim buffer(4095) As Byte
            Dim crc As Integer = 0
            Dim remaining As Long = length
            Do While remaining > 0
                ' Math.Min keeps each request within both the 4096-byte buffer and the bytes still
                ' owed, so CInt never sees more than 4096.
                Dim read As Integer = stream.Read(buffer, 0, CInt(Math.Min(buffer.Length, remaining)))
                ' A stream that ends early stops the loop, and the result then covers only the
                ' bytes actually read.
                If read = 0 Then Exit Do
                crc = CalculateCrc32(buffer, 0, read, crc)
                remaining -= read
            Loop
            Return crc
        End Function

        Public Shared Function BytesToInt(ByVal bytes As Byte()) As Integer
            ' BitConverter uses the machine's byte order and needs at least four bytes.
            Return BitConverter.ToInt32(bytes, 0)
        End Function

        Public Shared Function IntToBytes(ByVal value As Integer) As Byte()
            Return BitConverter.GetBytes(value)
        End Function

    End Class

    ''' <summary>
    ''' Adler-32 of part of a stream, worked out by SharpZipLib.
    ''' </summary>
    Friend NotInheritable Class Adler

        Public Shared Function CalculateAdler32(ByVal stream As Stream, ByVal offset As Integer, ByVal count As Integer) As Integer
            ' Unlike the CRC overload, this seeks without checking CanSeek, so the stream must
            ' support seeking.
            stream.Seek(offset, SeekOrigin.Begin)
            Dim checksum As New ICSharpCode.SharpZipLib.Checksum.Adler32()
            Dim buffer(4095) As Byte
            Dim remaining As Integer = count
            Do While remaining > 0
                Dim read As Integer = stream.Read(buffer, 0, Math.Min(buffer.Length, remaining))
                If read = 0 Then Exit Do
                checksum.Update(New ArraySegment(Of Byte)(buffer, 0, read))
                remaining -= read
            Loop
            ' Value is a Long holding a 32-bit checksum. It is narrowed to UInteger and its bytes
            ' are reread as a signed Integer, so large checksums come back negative.
            Return BitConverter.ToInt32(BitConverter.GetBytes(CUInt(checksum.Value)), 0)
        End Function

    End Class
End Namespace

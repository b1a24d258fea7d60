' Serializes a sub-record with a fixed 22-byte layout in which only the id varies, and reads that
' id back from a buffer.
Namespace Common.Spreadsheet
Friend Class CmoObjSubRecord : Inherits ObjSubRecord
    Private _id As UInt16

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal length As UInt16, ByVal buffer() As Byte)
        MyBase.New(length, buffer)
    End Sub

    Public Overrides Function ConvertToBytes() As Byte()
        ' result(21) gives 22 bytes: three fixed 16-bit values at offsets 0, 2 and 4, the id at
        ' offset 6, a zero word at offset 8 and twelve zero bytes from offset 10 to 21.
        Dim result(21) As Byte
        BitConverter.GetBytes(CShort(21)).CopyTo(result, 0)
        BitConverter.GetBytes(CShort(18)).CopyTo(result, 2)
        BitConverter.GetBytes(CShort(25)).CopyTo(result, 4)
        BitConverter.GetBytes(Me._id).CopyTo(result, 6)
        BitConverter.GetBytes(CUShort(0)).CopyTo(result, 8)

        Dim reserved(11) As Byte

        reserved.CopyTo(result, 10)

        Return result

    End Function

    Public Overrides Sub Read(ByVal buffer() As Byte)
        ' Read takes the id from offset 2 of the given buffer, which is a different offset from
        ' where ConvertToBytes places it.
        Me._id = BitConverter.ToUInt16(buffer, 2)
    End Sub

    Public Property ID() As UInt16
        Get
            Return _id
        End Get
        Set(ByVal value As UInt16)
            _id = value
        End Set
    End Property

End Class
End Namespace

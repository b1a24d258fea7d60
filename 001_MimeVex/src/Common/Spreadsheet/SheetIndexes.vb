' Reads and writes a fixed block of three 16-bit values, of which only the middle one is kept as
' the sheet index.
Imports System.IO

Namespace Common.Spreadsheet
Friend Class SheetIndexes : Inherits BinaryWritable
    Private _sheetIndex As UInt16

    Public Sub New(ByVal br As BinaryReader)
        br.ReadUInt16() 'reserved
        Me._sheetIndex = br.ReadUInt16()
        br.ReadUInt16() 'reserved
    End Sub

    Public Sub New(ByVal sheetIndex As UInt16)
        Me._sheetIndex = sheetIndex
    End Sub

    Public Overrides Sub Write(ByVal bw As BinaryWriter)
        bw.Write(CUShort(0)) 'reserved

        ' The sheet index fills both the second and third slots, but the reader discards the
        ' third, so a round trip keeps only the middle value.
        bw.Write(Me.SheetIndex)

        bw.Write(Me.SheetIndex)
    End Sub

    Public Property SheetIndex() As UInt16
        Get
            Return _sheetIndex
        End Get
        Set(ByVal value As UInt16)
            _sheetIndex = value
        End Set
    End Property

    Public Overrides ReadOnly Property Size() As Integer
        Get
            ' Matches the three two-byte values that Write emits and the BinaryReader constructor
            ' consumes.
            Return 6
        End Get
    End Property
End Class
End Namespace

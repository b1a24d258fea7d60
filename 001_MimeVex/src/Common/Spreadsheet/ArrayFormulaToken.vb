' Represents an array operand token in a formula's token stream. The base class is built with a
' size of 8 and the operand type. Read takes a one-byte column count and a two-byte row count from
' the given start index.
Namespace Common.Spreadsheet
Friend Class ArrayFormulaToken : Inherits FormulaToken
    Private _columnsAmount As Byte
    Private _rowsAmount As UInt16

    Public Sub New(ByVal code As FormulaTokenCode)
        MyBase.New(code, 8, FormulaTokenType.Operand)
    End Sub

    Public Overrides Function ConvertToBytes() As Byte()
        Dim result() As Byte = MyBase.ConvertToBytes()
        ' The second byte of the serialized token is always written as zero, whatever column and
        ' row counts this token holds.
        result(1) = 0
        Return result
    End Function

    Public Overrides Sub Read(ByVal rpnBytes() As Byte, ByVal startIndex As Integer)
        Me._columnsAmount = rpnBytes(startIndex)
        ' The row count is the two bytes after the column byte: for example, bytes 03 0A 00 give 3
        ' columns and 10 rows on a little-endian machine.
        Me._rowsAmount = BitConverter.ToUInt16(rpnBytes, startIndex + 1)
    End Sub

    Public Overrides Function ToString() As String
        Return String.Empty
    End Function

    Public ReadOnly Property ColumnsAmount() As Byte
        Get
            Return _columnsAmount
        End Get
    End Property

    Public ReadOnly Property RowsAmount() As UInt16
        Get
            Return _rowsAmount
        End Get
    End Property

End Class
End Namespace

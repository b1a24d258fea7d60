Imports System.Collections.Generic
Imports System.Text
Imports ZXing

Namespace Barcode.Encoder

    ''' <summary>
    ''' Encodes text as a DataMatrix symbol through ZXing.Net. The result is one line of "0"/"1"
    ''' modules per row, lines separated by ";".
    ''' </summary>
    Public Class DataMatrixEncoder
        ''' <summary>A DataMatrixSize value; 0 chooses the smallest square size that fits.</summary>
        Public targetSizeID As Integer
        ''' <summary>An EncodationMode value; 0 lets ZXing choose.</summary>
        Public m_nPreferredEncodation As Integer
        ''' <summary>Kept for the callers: ZXing always puts bytes its encodation cannot hold in Base 256.</summary>
        Public binaryEncode As Boolean = True

        ' Rows and columns of the fixed sizes, in DataMatrixSize order from SIZE_10X10.
        Private Shared ReadOnly _sizes As Integer(,) = {
            {10, 10}, {12, 12}, {14, 14}, {16, 16}, {18, 18}, {20, 20}, {22, 22}, {24, 24}, {26, 26}, {32, 32},
            {36, 36}, {40, 40}, {44, 44}, {48, 48}, {52, 52}, {64, 64}, {72, 72}, {80, 80}, {88, 88}, {96, 96},
            {104, 104}, {120, 120}, {132, 132}, {144, 144}, {8, 18}, {8, 32}, {12, 26}, {12, 36}, {16, 36}, {16, 48}}

        ''' <summary>
        ''' Returns the module rows, or "" for empty text or text too large for the size.
        ''' </summary>
        Public Function Encode(ByVal text As String) As String
            Dim hints As New Dictionary(Of EncodeHintType, Object)
            If targetSizeID > 0 AndAlso targetSizeID <= _sizes.GetLength(0) Then
                Dim size As New Dimension(_sizes(targetSizeID - 1, 1), _sizes(targetSizeID - 1, 0))
                hints(EncodeHintType.MIN_SIZE) = size
                hints(EncodeHintType.MAX_SIZE) = size
            Else
                ' The rectangular sizes are chosen only by name.
                hints(EncodeHintType.DATA_MATRIX_SHAPE) = ZXing.Datamatrix.Encoder.SymbolShapeHint.FORCE_SQUARE
            End If
            If m_nPreferredEncodation > 0 Then
                hints(EncodeHintType.DATA_MATRIX_DEFAULT_ENCODATION) = m_nPreferredEncodation - 1
            End If
            Dim matrix As ZXing.Common.BitMatrix
            Try
                matrix = New ZXing.Datamatrix.DataMatrixWriter().encode(text, BarcodeFormat.DATA_MATRIX, 0, 0, hints)
            Catch ex As Exception
                Return ""
            End Try
            Dim sb As New StringBuilder()
            For y As Integer = 0 To matrix.Height - 1
                If y > 0 Then sb.Append(";"c)
                For x As Integer = 0 To matrix.Width - 1
                    sb.Append(If(matrix(x, y), "1"c, "0"c))
                Next
            Next
            Return sb.ToString()
        End Function
    End Class

End Namespace

Imports System.Collections.Generic
Imports System.Text
Imports ZXing

Namespace Barcode.Encoder

    ''' <summary>
    ''' Encodes text as a PDF417 matrix through ZXing.Net. The result is one line of "0"/"1"
    ''' modules per codeword row, lines separated by ";".
    ''' </summary>
    Public Class PDF417Encoder
        ''' <summary>Overall height to width of the symbol.</summary>
        Public aspectRatio As Double = 1
        ''' <summary>Codeword columns and rows; 0 lets ZXing choose.</summary>
        Public codeColumns As Integer
        Public codeRows As Integer
        ''' <summary>Module sizes in px; the image classes apply them.</summary>
        Public moduleheight As Integer
        Public modulewidth As Integer
        ''' <summary>Error correction level 0 to 8; 9 chooses one from the data length.</summary>
        Public errorLevel As Integer = 9
        ''' <summary>Compact PDF417 (no right row indicator).</summary>
        Public isTruncated As Boolean

        ''' <summary>
        ''' Returns the module rows, or "" when ZXing cannot encode the text.
        ''' </summary>
        Public Function Encode(ByVal text As String) As String
            Dim hints As New Dictionary(Of EncodeHintType, Object)
            hints(EncodeHintType.MARGIN) = 0
            hints(EncodeHintType.ERROR_CORRECTION) = errorLevel
            hints(EncodeHintType.PDF417_COMPACT) = isTruncated
            ' ZXing takes width over height.
            If aspectRatio > 0 Then hints(EncodeHintType.PDF417_IMAGE_ASPECT_RATIO) = CSng(1 / aspectRatio)
            If codeColumns > 0 OrElse codeRows > 0 Then
                Dim cols As Integer = If(codeColumns > 0, codeColumns, 1)
                Dim maxCols As Integer = If(codeColumns > 0, codeColumns, 30)
                Dim rows As Integer = If(codeRows > 0, codeRows, 3)
                Dim maxRows As Integer = If(codeRows > 0, codeRows, 90)
                hints(EncodeHintType.PDF417_DIMENSIONS) = New ZXing.PDF417.Internal.Dimensions(cols, maxCols, rows, maxRows)
            End If
            Dim matrix As ZXing.Common.BitMatrix
            Try
                matrix = New ZXing.PDF417.PDF417Writer().encode(text, BarcodeFormat.PDF_417, 0, 0, hints)
            Catch ex As Exception
                Return ""
            End Try
            ' ZXing repeats each codeword row 4 times.
            Dim sb As New StringBuilder()
            For y As Integer = 0 To matrix.Height - 1 Step 4
                If y > 0 Then sb.Append(";"c)
                For x As Integer = 0 To matrix.Width - 1
                    sb.Append(If(matrix(x, y), "1"c, "0"c))
                Next
            Next
            Return sb.ToString()
        End Function
    End Class

End Namespace

Imports System.Drawing

Namespace Barcode

    ''' <summary>
    ''' Draws a DataMatrix symbol from its module rows (see DataMatrixEncoder) with its top comment. Sizes
    ''' are in pixels.
    ''' </summary>
    Public Class DataMatrixImage
        ''' <summary>
        ''' The "0"/"1" rows from DataMatrixEncoder, joined by ";". An empty value draws no symbol,
        ''' because DrawMatrix returns on empty.
        ''' </summary>
        Public encodebinarystr As String
        Public topcomment As String
        Public backcolor As Color = Color.White
        Public forecolor As Color = Color.Black
        Public txtFont As Font
        ''' <summary>
        ''' Each module is filled at modulewidth x moduleheight pixels. ImageService gives both the
        ''' same value, so modules stay square.
        ''' </summary>
        Public moduleheight As Integer = 1
        Public modulewidth As Integer = 1
        Public symbolheight As Integer
        Public symbolwidth As Integer
        Public leftmargin As Integer
        Public topmargin As Integer
        Public topcommentleftmargin As Integer
        Public topcommenttopmargin As Integer

        Public Sub DrawDataMatrix(ByVal g As Graphics)
            ' The background is cleared first, then the comment and the matrix are drawn with one
            ' brush, which the Using block disposes.
            g.Clear(backcolor)
            Using brush As New SolidBrush(forecolor)
                LinearImage.DrawComment(g, brush, txtFont, topcomment, topcommentleftmargin, topcommenttopmargin)
                LinearImage.DrawMatrix(g, brush, encodebinarystr, leftmargin, topmargin, modulewidth, moduleheight)
            End Using
        End Sub
    End Class

End Namespace

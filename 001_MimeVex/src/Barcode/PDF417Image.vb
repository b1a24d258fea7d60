Imports System.Drawing

Namespace Barcode

    ''' <summary>
    ''' Draws a PDF417 symbol from its module rows (see PDF417Encoder) with its top comment. Sizes
    ''' are in pixels.
    ''' </summary>
    Public Class PDF417Image
        ''' <summary>
        ''' Module rows passed unchanged to LinearImage.DrawMatrix, along with the margins and
        ''' module sizes below.
        ''' </summary>
        Public encodebinarystr As String
        Public topcomment As String
        Public backcolor As Color = Color.White
        Public forecolor As Color = Color.Black
        Public txtFont As Font
        ''' <summary>
        ''' Module sizes start at 1, so a symbol whose sizes are never set draws one pixel per
        ''' module.
        ''' </summary>
        Public moduleheight As Integer = 1
        Public modulewidth As Integer = 1
        Public symbolheight As Integer
        Public symbolwidth As Integer
        Public leftmargin As Integer
        Public topmargin As Integer
        Public topcommentleftmargin As Integer
        Public topcommenttopmargin As Integer

        ''' <summary>
        ''' Clears the whole surface to backcolor first, so anything drawn earlier is lost. The
        ''' comment and the matrix then share one forecolor brush, which the Using block disposes
        ''' after both calls.
        ''' </summary>
        Public Sub DrawPDF417(ByVal g As Graphics)
            g.Clear(backcolor)
            Using brush As New SolidBrush(forecolor)
                LinearImage.DrawComment(g, brush, txtFont, topcomment, topcommentleftmargin, topcommenttopmargin)
                LinearImage.DrawMatrix(g, brush, encodebinarystr, leftmargin, topmargin, modulewidth, moduleheight)
            End Using
        End Sub
    End Class

End Namespace

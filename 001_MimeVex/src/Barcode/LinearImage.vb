Imports System.Drawing

Namespace Barcode

    ''' <summary>
    ''' Draws a linear symbol from its module string (see LinearEncoder) with its top comment,
    ''' human readable text and bearer bars. Sizes are in pixels.
    ''' </summary>
    Public Class LinearImage
        Public encodestr As String
        ''' <summary>
        ''' The module string from LinearEncoder: "0" is space, "1" is bar, "2" is a short POSTNET
        ''' bar. Each module is narrowbarwidth pixels wide.
        ''' </summary>
        Public encodebinarystr As String
        Public checkstr As String
        Public topcomment As String
        Public forecolor As Color = Color.Black
        Public backcolor As Color = Color.White
        Public txtFont As Font
        Public symbolwidth As Integer
        Public symbolheight As Integer
        Public narrowbarwidth As Integer = 1
        Public barheight As Integer
        Public leftmargin As Integer
        Public topmargin As Integer
        Public textmargin As Integer
        Public topcommentleftmargin As Integer
        Public topcommenttopmargin As Integer
        Public symbology As Integer
        Public resolutiondpi As Integer = 96
        ''' <summary>
        ''' 1 centres the text under the bars, 2 right-aligns it, and any other value starts it at
        ''' leftmargin.
        ''' </summary>
        Public textalignment As Integer = 1
        Public addcheckdigittotext As Boolean = True
        Public showtext As Boolean = True
        Public texttostretch As Boolean = True
        Public bearerbars As Boolean

        Public Sub DrawLinear(ByVal g As Graphics)
            g.Clear(backcolor)
            Dim brush As New SolidBrush(forecolor)
            DrawComment(g, brush, txtFont, topcomment, topcommentleftmargin, topcommenttopmargin)
            ' A null module string counts as empty, so only the comment, bearer bars and text are
            ' drawn.
            Dim modules As String = If(encodebinarystr, "")
            ' Runs of equal modules are drawn as one rectangle.
            Dim i As Integer = 0
            While i < modules.Length
                Dim j As Integer = i
                ' Example: "1110010" has runs 111, 00, 1 and 0. Bars are filled at module 0, three
                ' modules wide, and at module 5, one wide.
                While j < modules.Length AndAlso modules(j) = modules(i)
                    j += 1
                End While
                If modules(i) <> "0"c Then
                    Dim y As Single = topmargin
                    Dim h As Single = barheight
                    ' A short POSTNET bar is 2/5 of a tall one.
                    If modules(i) = "2"c Then
                        ' With barheight 50, the short bar starts 30 px down and is 20 px tall, so
                        ' its bottom lines up with the tall bars.
                        y += barheight * 3 / 5
                        h = barheight * 2 / 5
                    End If
                    ' Module i starts at leftmargin + i * narrowbarwidth, so a run of j - i
                    ' modules is one rectangle of that many widths.
                    g.FillRectangle(brush, leftmargin + i * narrowbarwidth, y, (j - i) * narrowbarwidth, h)
                End If
                i = j
            End While
            ' The symbol's pixel width, used for bearer bars and for placing the text.
            Dim barsWidth As Integer = modules.Length * narrowbarwidth
            If bearerbars Then
                Dim thick As Integer = 2 * narrowbarwidth
                g.FillRectangle(brush, leftmargin, topmargin - thick, barsWidth, thick)
                g.FillRectangle(brush, leftmargin, topmargin + barheight, barsWidth, thick)
            End If
            If showtext AndAlso txtFont IsNot Nothing Then
                Dim text As String = If(encodestr, "")
                ' Check chars are appended only when addcheckdigittotext is set and the encoder
                ' supplied them.
                If addcheckdigittotext AndAlso checkstr IsNot Nothing Then text &= checkstr
                Dim y As Single = topmargin + barheight + textmargin + If(bearerbars, 2 * narrowbarwidth, 0)
                If texttostretch AndAlso text.Length > 0 Then
                    ' Each char is centred in its own equal slot across the bars.
                    Dim fmt As New StringFormat()
                    fmt.Alignment = StringAlignment.Center
                    For k As Integer = 0 To text.Length - 1
                        ' Char k is centred at the middle of slot k of text.Length equal slots.
                        ' With barsWidth 100 and "AB", the centres fall at 25 and 75 past
                        ' leftmargin.
                        g.DrawString(text(k).ToString(), txtFont, brush, leftmargin + barsWidth * (2 * k + 1) / (2 * text.Length), y, fmt)
                    Next
                Else
                    Dim fmt As New StringFormat()
                    Dim x As Single = leftmargin
                    Select Case textalignment
                        Case 1
                            fmt.Alignment = StringAlignment.Center
                            ' The text is centred at the middle of the bars.
                            x = leftmargin + barsWidth / 2
                        Case 2
                            fmt.Alignment = StringAlignment.Far
                            x = leftmargin + barsWidth
                    End Select
                    g.DrawString(text, txtFont, brush, x, y, fmt)
                End If
            End If
            brush.Dispose()
        End Sub

        ''' <summary>
        ''' The top comment at its margins, shared by the three image classes.
        ''' </summary>
        Friend Shared Sub DrawComment(ByVal g As Graphics, ByVal brush As Brush, ByVal font As Font, ByVal comment As String, ByVal left As Integer, ByVal top As Integer)
            ' Nothing is drawn without a font or a non-empty comment.
            If font IsNot Nothing AndAlso Not String.IsNullOrEmpty(comment) Then
                g.DrawString(comment, font, brush, left, top)
            End If
        End Sub

        ''' <summary>
        ''' Draws the "0"/"1" rows of a 2-D symbol, one module modulewidth x moduleheight.
        ''' </summary>
        Friend Shared Sub DrawMatrix(ByVal g As Graphics, ByVal brush As Brush, ByVal rows As String, ByVal left As Integer, ByVal top As Integer, ByVal modulewidth As Integer, ByVal moduleheight As Integer)
            ' An empty or null row string draws nothing.
            If String.IsNullOrEmpty(rows) Then Return
            ' Row r of the ";"-separated lines is drawn at top + r * moduleheight.
            Dim lines As String() = rows.Split(";"c)
            For r As Integer = 0 To lines.Length - 1
                Dim line As String = lines(r)
                Dim i As Integer = 0
                While i < line.Length
                    Dim j As Integer = i
                    While j < line.Length AndAlso line(j) = line(i)
                        j += 1
                    End While
                    ' Only runs of "1" are filled. Any other char is left as background.
                    If line(i) = "1"c Then
                        g.FillRectangle(brush, left + i * modulewidth, top + r * moduleheight, (j - i) * modulewidth, moduleheight)
                    End If
                    i = j
                End While
            Next
        End Sub
    End Class

End Namespace

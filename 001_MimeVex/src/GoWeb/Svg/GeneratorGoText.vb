' Writes a GoText as an SVG text element, optionally preceded by a background rectangle and a
' border. Each displayed line becomes a tspan with explicit x, y and textLength. Positions come
' from GDI+ measurement, using a Graphics over a one-pixel bitmap and a StringFormat built from
' the text's trimming, alignment, direction and wrapping settings. GenerateBody writes font
' attributes and the first baseline, and GenerateText1 splits the text at line breaks and tracks
' the vertical offset. drawString then either places one line or breaks it into words that fit the
' wrapping width.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml


Namespace GoWeb.Svg
    Friend Class GeneratorGoText
        Inherits GoSvgGenerator

        ''' <summary>
        ''' Used only to obtain a Graphics for string measurement; nothing is drawn into it.
        ''' </summary>
        Private myDummyBitmap As System.Drawing.Bitmap = New System.Drawing.Bitmap(1, 1)

        Public Sub New()
            MyBase.New()
            Me.TransformerType = GetType(GoText)
        End Sub

        Public Overrides Sub GenerateBody(ByVal obj As Object)
            MyBase.GenerateBody(obj)

            Dim t As GoText = CType(obj, GoText)

            ' draw a background, if any
            If Not t.TransparentBackground AndAlso t.BackgroundColor <> Color.Empty Then
                Dim b As SolidBrush = New SolidBrush(t.BackgroundColor)
                Me.WriteRectangle(Nothing, b, t.Bounds)
                b.Dispose()
            End If

            ' draw a border, if any
            If t.Bordered Then
                Dim p As Pen = New Pen(t.TextColor)
                Dim borderRect As RectangleF = t.Bounds
                ' The border is one unit wider on each side: X 10, width 50 becomes X 9, width 52.
                borderRect.X -= 1
                borderRect.Width += 2
                Me.WriteRectangle(p, Nothing, borderRect)
                p.Dispose()
            End If

            ' draw the text
            Dim f As Font = t.Font

            Dim ff As FontFamily = f.FontFamily
            Dim ascent As Single = ff.GetCellAscent(f.Style)
            Dim emheight As Single = ff.GetEmHeight(f.Style)
            ' Scales the font's line height by the ascent-to-em ratio, giving the distance from a
            ' line's top to its baseline, which is what an SVG text y denotes.
            Dim lineheight As Single = f.GetHeight() * ascent / emheight

            Me.WriteStartElement("text")
            ' Font attributes are written only when they differ from GoText defaults, or from
            ' black for the fill.
            If t.FamilyName <> GoText.DefaultFontFamilyName Then
                Me.WriteAttrVal("font-family", t.FamilyName)
            End If
            If t.FontSize <> GoText.DefaultFontSize Then
                Me.WriteAttrVal("font-size", XmlConvert.ToString(t.FontSize) + "pt")
            End If
            If t.Bold Then
                Me.WriteAttrVal("font-weight", "bold")
            End If
            If t.Italic Then
                Me.WriteAttrVal("font-style", "italic")
            End If
            If t.Underline Then
                Me.WriteAttrVal("text-decoration", "underline")
            End If
            If t.TextColor <> Color.Black Then
                Me.WriteAttrVal("fill", Me.TranslateColor(t.TextColor))
            End If
            ' Opacity comes from the alpha channel and is written whenever the color is not fully
            ' opaque.
            If t.TextColor.A <> 255 Then
                Me.WriteAttrVal("fill-opacity", Me.TranslateAlpha(t.TextColor))
            End If

            Dim r As RectangleF = t.Bounds
            ' Moves y down to the first baseline: a baseline offset of 12.7 truncates to 12, so y
            ' grows by 11.
            r.Y += CInt(Fix(lineheight)) - 1
            GenerateText1(t, r)
            Me.WriteEndElement()
        End Sub

        Private Shared ReadOnly myNewlineArray As Char() = New Char() {ControlChars.Cr, ControlChars.Lf}
        Private Function FindFirstLineBreak(ByVal str As String, ByVal start As Integer) As Integer
            Dim unused As Integer = 0
            Return FindFirstLineBreak(str, start, unused)
        End Function
        ''' <summary>
        ''' Returns the index of the first CR or LF at or after start, or -1. nextline gets the
        ''' start of the following line, skipping both characters of a CRLF. For "ab\r\ncd" from 0
        ''' it returns 2 and sets 4. With no break found, nextline is left unchanged.
        ''' </summary>
        Private Function FindFirstLineBreak(ByVal str As String, ByVal start As Integer, ByRef nextline As Integer) As Integer
            Dim i As Integer = str.IndexOfAny(myNewlineArray, start)
            If (i >= 0) Then
                If str(i) = ControlChars.Cr AndAlso i + 1 < str.Length AndAlso str(i + 1) = ControlChars.Lf Then
                    nextline = i + 2
                    Return i
                End If
                nextline = i + 1
            End If
            Return i
        End Function
        Private Sub GenerateText1(ByVal t As GoText, ByVal rect As RectangleF)

            Dim s As String = t.Text()
            If (s.Length = 0) Then Exit Sub
            Dim font As Font = t.Font
            If (font Is Nothing) Then Exit Sub
            Dim lineheight As Single = font.GetHeight()

            Dim g As Graphics = Graphics.FromImage(myDummyBitmap)

            Dim i As Integer = -1
            ' Single-line text keeps only the part before the first break.
            If Not t.Multiline Then
                i = FindFirstLineBreak(s, 0)
                If (i >= 0) Then
                    s = s.Substring(0, i)
                End If
            End If

            Dim fmt As StringFormat = getStringFormat(t, MyBase.View)

            Dim curheight As Single = 0
            Dim start As Integer = 0
            Dim nextstart As Integer = -1
            Dim newrect As RectangleF
            Dim eol As Boolean = False
            ' Each pass handles one line. When no break remains, the rest of the string is the
            ' last line and eol ends the loop, so the stale nextstart is never used.
            Do While Not eol

                i = FindFirstLineBreak(s, start, nextstart)
                If (i = -1) Then
                    i = s.Length
                    eol = True
                End If

                If (start <= i) Then
                    Dim ss As String = s.Substring(start, i - start)
                    If (ss.Length > 0) Then

                        ' Each line gets the part of the bounds below what earlier lines used.
                        newrect = New RectangleF(rect.X, rect.Y + curheight, rect.Width, rect.Height - curheight)
                        drawString(t, ss, newrect, g, font, fmt)

                        If (t.Wrapping) Then

                            Dim numchars As Integer = 0
                            Dim numlines As Integer = 0
                            ' With wrapping, the advance is the measured height of the line laid
                            ' out in the available rectangle. A line filling three rows moves the
                            ' next one down by about three rows.
                            Dim strsize As SizeF = g.MeasureString(ss, font, New SizeF(newrect.Width, newrect.Height), fmt, numchars, numlines)

                            curheight += strsize.Height

                        Else ' not wrapping

                            curheight += lineheight

                        End If

                    Else ' ss is empty
                        ' An empty line, as between two consecutive breaks, still advances by one
                        ' font height.
                        curheight += lineheight
                    End If ' ss not empty
                End If
                start = nextstart

            Loop ' while not eol

            ' Both are owned here; getStringFormat returns a new format each call.
            g.Dispose()
            fmt.Dispose()

        End Sub

        Private Sub drawString2(ByVal line As String, ByVal r As RectangleF, ByVal fmt As StringFormat)
            WriteStartElement("tspan")
            WriteAttrVal("x", r.X)
            WriteAttrVal("y", r.Y)
            ' textLength pins the rendered width to the width computed by GetXPos.
            WriteAttrVal("textLength", r.Width)
            WriteTextBody(line)
            WriteEndElement()
        End Sub

        Private Sub drawString(ByVal t As GoText, ByVal str As String, ByVal rect As RectangleF, ByVal g As Graphics, ByVal font As Font, ByVal fmt As StringFormat)
            Dim ht As Single = font.GetHeight()
            Dim lineheight As Single = ht
            Dim r As RectangleF = rect
            If (Not t.Wrapping) Then
                ' Without wrapping the line keeps one line height. Its width is estimated as 90
                ' percent of the measured width plus one before alignment.
                r.Height = Math.Min(r.Height, lineheight + 1)
                Dim szw As Single = getStringWidth(str, g, font, fmt) * 0.9F + 1
                r = GetXPos(t, szw, r)
                drawString2(str, r, fmt)
                ' not clipping here because we should get a "real" text output that will clip automatically
            Else
                ' Output as many lines needed to fit in the bounds
                Dim w As Single = Math.Min(t.WrappingWidth, rect.Width)
                Dim s As String = str
                Dim newrect As RectangleF = r
                Dim savedrect As RectangleF = r
                Do While Not s.Length = 0
                    Dim word As String = getFirstWord(s)
                    s = s.Substring(word.Length)
                    Dim line As String
                    ' A word too wide for a line is split. The longest prefix of at least one
                    ' character whose scaled width fits goes on its own line, and the remainder is
                    ' tried again until no full line height is left.
                    While getStringWidth(word, g, font, fmt) * 0.9F > w
                        Dim i As Integer = 1
                        Do While getStringWidth(word.Substring(0, i), g, font, fmt) * 0.9F <= w
                            i += 1
                        Loop
                        i -= 1
                        If (i < 1) Then i = 1
                        line = word.Substring(0, i)
                        savedrect = GetXPos(t, CInt(Fix(getStringWidth(line, g, font, fmt))) + 1, newrect)
                        drawString2(line, savedrect, fmt)
                        newrect.Y += lineheight
                        newrect.Height -= lineheight
                        word = word.Substring(i)
                        If (newrect.Height < lineheight) Then Exit While
                    End While ' word wider than bounds.Width
                    If (newrect.Height < lineheight) Then Exit Do
                    Dim nextword As String = getFirstWord(s)
                    ' Greedy fill: following words are appended while the combined scaled width
                    ' still fits, then the run is emitted as one line.
                    While nextword.Length > 0 AndAlso getStringWidth(word & nextword, g, font, fmt) * 0.9F <= w
                        word = word & nextword
                        s = s.Substring(nextword.Length)
                        nextword = getFirstWord(s)
                    End While
                    savedrect = GetXPos(t, CInt(Fix(getStringWidth(word, g, font, fmt))) + 1, newrect)
                    drawString2(word, savedrect, fmt)
                    newrect.Y += lineheight
                    newrect.Height -= lineheight
                    ' Stops once the remaining height cannot hold a full line, so further text is
                    ' not written.
                    If (newrect.Height < lineheight) Then Exit Do
                Loop ' not at end of string
            End If
        End Sub

        ''' <summary>
        ''' Returns the leading non-whitespace run plus the whitespace after it: "foo  bar" gives
        ''' "foo  ". If that reaches the end, the whole string is returned. An empty string returns
        ''' empty, which ends the caller's word loops.
        ''' </summary>
        Private Function getFirstWord(ByVal str As String) As String
            Dim slen As Integer = str.Length
            Dim i As Integer = 0
            ' Get the word
            While i < slen AndAlso Not Char.IsWhiteSpace(str.Chars(i))
                i += 1
            End While
            ' Skip trailing space
            While i < slen AndAlso Char.IsWhiteSpace(str.Chars(i))
                i += 1
            End While
            If i >= slen Then
                Return str
            End If
            Return str.Substring(0, i)
        End Function

        Private Function getStringFormat(ByVal t As GoText, ByVal view As GoView) As StringFormat
            ' Starts from a copy of GenericTypographic. Trailing spaces are measured because words
            ' from getFirstWord keep theirs.
            Dim fmt As StringFormat = New StringFormat(System.Drawing.StringFormat.GenericTypographic)
            fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            fmt.Trimming = t.StringTrimming
            ' LineLimit is set only when some trimming is requested.
            If t.StringTrimming = StringTrimming.None Then
                fmt.FormatFlags = fmt.FormatFlags And Not StringFormatFlags.LineLimit
            Else
                fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.LineLimit
            End If
            ' The same alignment code groups as GetXPos; unlisted values fall back to Near.
            Select Case (t.Alignment)
                Case 2, 16 : fmt.Alignment = StringAlignment.Near
                Case 1, 32, 128 : fmt.Alignment = StringAlignment.Center
                Case 4, 8, 64 : fmt.Alignment = StringAlignment.Far
                Case Else : fmt.Alignment = StringAlignment.Near
            End Select

            If isRightToLeft(t, view) Then
                fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.DirectionRightToLeft
            Else
                fmt.FormatFlags = fmt.FormatFlags And Not StringFormatFlags.DirectionRightToLeft
            End If

            Dim needToSetNoWrap As Boolean = True
            ' NoWrap is set unless the text wraps.
            If t.Wrapping Then
                fmt.FormatFlags = fmt.FormatFlags And Not StringFormatFlags.NoWrap
                needToSetNoWrap = False
            End If
            If needToSetNoWrap Then
                fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.NoWrap
            End If

            Return fmt
        End Function

        Private Function getStringWidth(ByVal str As String, ByVal g As Graphics, ByVal font As Font, ByVal fmt As StringFormat) As Single
            ' Measured from an origin with no layout bound, so this is the unwrapped single-line
            ' width.
            Dim sz As SizeF = g.MeasureString(str, font, New PointF(), fmt)
            Return sz.Width
        End Function

        ''' <summary>
        ''' Clamps the width to the rectangle, then shifts X by alignment group. For X 10, width 100
        ''' and a string 40 wide, centering gives X 40 and far alignment X 70. The returned width is
        ''' the clamped string width.
        ''' </summary>
        Private Function GetXPos(ByVal t As GoText, ByVal swidth As Single, ByVal rect As RectangleF) As RectangleF
            If swidth > rect.Width Then swidth = rect.Width
            Select Case t.Alignment
                Case 2, 16
                Case 1, 32, 128
                    rect.X = rect.X + (rect.Width / 2) - (swidth / 2)
                Case 4, 8, 64
                    rect.X = rect.X + (rect.Width) - (swidth)
                Case Else
            End Select
            rect.Width = swidth
            Return rect
        End Function

        Friend Function isRightToLeft(ByVal t As GoText, ByVal view As GoView) As Boolean
            ' Direction depends only on the text's RightToLeft; the view argument is not
            ' consulted.
            Return t.RightToLeft
        End Function
    End Class

End Namespace

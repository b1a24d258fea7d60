' Turns a GDI+ HatchBrush into an SVG pattern fill. GenerateDefinitions writes one pattern per
' brush, with id "B" plus the shared name. The pattern is a tile whose size comes from
' HatchPatternSize, holding a background rect and a group of foreground cells drawn by
' GenerateHatchPattern. GenerateAttributes then points the fill at that pattern, so the
' definitions pass must run first. Cells are built from four helpers: P for a single unit square,
' H for a horizontal run, V for a vertical run and R for a block. All coordinates are in tile
' units, and the tiles repeat to form the hatch.
Imports System.Xml
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Drawing.Printing

Namespace GoWeb.Svg
    Class GeneratorHatchBrush
        Inherits GoSvgGenerator
        Public Sub New()
            ' Ties this generator to HatchBrush objects.
            TransformerType = GetType(HatchBrush)
        End Sub
        Public Overrides Sub GenerateAttributes(ByVal obj As Object)
            MyBase.GenerateAttributes(obj)
            Dim fillBrush As HatchBrush = CType(obj, HatchBrush)
            Dim [shared] As String
            ' If the brush has no pattern yet, no fill attribute is added here.
            [shared] = Me.Writer.FindShared(fillBrush)
            If [shared] IsNot Nothing Then
                Me.WriteAttrVal("fill", "url(#B" & [shared] & ")")
            End If
        End Sub
        Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
            MyBase.GenerateDefinitions(obj)
            Dim fillBrush As HatchBrush = CType(obj, HatchBrush)
            ' Each brush is defined once; later uses of the same brush reuse the pattern name.
            If Me.Writer.FindShared(fillBrush) Is Nothing Then
                Dim name As String
                name = Me.Writer.MakeShared(fillBrush)
                Dim background As Color
                background = fillBrush.BackgroundColor
                Dim foreground As Color
                foreground = fillBrush.ForegroundColor
                Dim patternSize As SizeF
                ' The tile size must match the cell coordinates in GenerateHatchPattern; for
                ' Percent50, a 2 by 2 tile with cells at (0,0) and (1,1) repeats into a
                ' checkerboard.
                patternSize = Me.HatchPatternSize(fillBrush.HatchStyle)
                Me.WriteStartElement("pattern")
                Me.WriteAttrVal("id", "B" & name)
                ' With userSpaceOnUse, the tile is measured in drawing units and repeats from the
                ' user-space origin rather than being sized to each shape's bounding box.
                Me.WriteAttrVal("patternUnits", "userSpaceOnUse")
                Me.WriteAttrVal("width", patternSize.Width)
                Me.WriteAttrVal("height", patternSize.Height)
                Me.WriteAttrVal("viewBox", "0 0 " + XmlConvert.ToString(patternSize.Width) + " " + XmlConvert.ToString(patternSize.Height))
                ' Scaling by the inverse of DocScale offsets the view's zoom so the hatch keeps
                ' its unscaled cell size; with DocScale 2, the transform is scale(0.5).
                If Me.View IsNot Nothing AndAlso Me.View.DocScale <> 1.0F Then
                    Me.WriteAttrVal("patternTransform", "scale(" + XmlConvert.ToString(1.0F / Me.View.DocScale) + ")")
                End If
                ' Lets cells that extend past the tile edge still render.
                Me.WriteAttrVal("overflow", "visible")
                ' Background
                Me.WriteStartElement("rect")
                ' The background rect covers the whole tile; alpha goes into fill-opacity,
                ' separate from the color value.
                Me.WriteAttrVal("fill", TranslateColor(background))
                Me.WriteAttrVal("fill-opacity", TranslateAlpha(background))
                Me.WriteAttrVal("stroke", "none")
                Me.WriteAttrVal("width", patternSize.Width)
                Me.WriteAttrVal("height", patternSize.Height)
                Me.WriteEndElement()
                ' Foreground
                Me.WriteStartElement("g")
                ' Foreground cells carry no fill of their own and take the color and opacity set
                ' on this group.
                Me.WriteAttrVal("fill", TranslateColor(foreground))
                Me.WriteAttrVal("fill-opacity", TranslateAlpha(foreground))
                Me.WriteAttrVal("stroke", "none")
                Me.GenerateHatchPattern(fillBrush.HatchStyle)
                Me.WriteEndElement()
                ' The first close ends the foreground group and the second ends the pattern.
                Me.WriteEndElement()
            End If
        End Sub
        ''' <summary>
        ''' Writes the foreground cells for a style in tile coordinates that must fit within
        ''' HatchPatternSize for that style. Because the tiles repeat, runs that touch opposite
        ''' edges join into continuous lines. Styles not listed fall to the cross drawn in Case
        ''' Else.
        ''' </summary>
        Public Overridable Sub GenerateHatchPattern(ByVal style As HatchStyle)
            Select Case style
                Case HatchStyle.Horizontal  ' .....
                    ' In a 1 by 8 tile, one cell repeats across to form a one-unit line every 8
                    ' rows.
                    P(0, 0)
                Case HatchStyle.Vertical  ' |||||
                    P(0, 0)
                Case HatchStyle.ForwardDiagonal  ' /////
                    ' Two-wide runs step down and right one row at a time; P(7,7) and P(0,7)
                    ' finish the last row, so the diagonal joins the next tile across the corner.
                    H(0, 0, 2) : H(1, 1, 2) : H(2, 2, 2) : H(3, 3, 2) : H(4, 4, 2) : H(5, 5, 2) : H(6, 6, 2)
                    P(7, 7) : P(0, 7)
                Case HatchStyle.BackwardDiagonal  ' \\\\\
                    P(0, 0) : P(7, 0)
                    H(6, 1, 2) : H(5, 2, 2) : H(4, 3, 2) : H(3, 4, 2) : H(2, 5, 2) : H(1, 6, 2) : H(0, 7, 2)
                Case HatchStyle.DiagonalCross  ' XXXXX
                    H(0, 0, 2) : H(1, 1, 2) : H(2, 2, 2) : H(3, 3, 2) : H(4, 4, 2) : H(5, 5, 2) : H(6, 6, 2)
                    P(7, 7) : P(0, 7)
                    ' The second diagonal leaves out (3,3), which the first diagonal already
                    ' covers, so the crossing is not drawn twice.
                    H(6, 0, 2) : H(5, 1, 2) : H(4, 2, 2) : H(2, 4, 2) : H(1, 5, 2) : H(0, 6, 2)
                Case HatchStyle.Percent05
                    ' Two cells out of 64 give the sparse 5 percent dot pattern.
                    P(0, 0) : P(4, 4)
                Case HatchStyle.Percent10
                    P(0, 0) : P(4, 2) : P(0, 4) : P(4, 6)
                Case HatchStyle.Percent20
                    P(0, 0) : P(2, 2)
                Case HatchStyle.Percent25
                    ' In a 4 by 4 tile, these 4 cells cover 4 of 16 units, which is 25 percent.
                    P(0, 0) : P(2, 1) : P(0, 2) : P(2, 3)
                Case HatchStyle.Percent30
                    P(0, 0) : P(1, 1) : P(2, 2) : P(3, 3) : P(2, 0) : P(0, 2)
                Case HatchStyle.Percent40
                    P(0, 0) : P(2, 0) : P(1, 1) : P(3, 1) : P(0, 2) : P(2, 2) : P(1, 3)
                    P(4, 0) : P(6, 0) : P(5, 1) : P(7, 1) : P(4, 2) : P(6, 2) : P(5, 3) : P(7, 3)
                    P(0, 4) : P(2, 4) : P(1, 5) : P(3, 5) : P(0, 6) : P(2, 6) : P(1, 7) : P(3, 7)
                    P(4, 4) : P(6, 4) : P(5, 5) : P(7, 5) : P(4, 6) : P(6, 6) : P(5, 7)
                Case HatchStyle.Percent50
                    P(0, 0) : P(1, 1)
                Case HatchStyle.Percent60
                    H(0, 0, 2) : P(3, 0) : P(0, 1) : P(2, 1) : H(1, 2, 3) : P(0, 3) : P(2, 3)
                Case HatchStyle.Percent70
                    V(0, 0, 4) : V(2, 0, 4) : P(1, 0) : P(3, 1) : P(1, 2) : P(3, 3)
                Case HatchStyle.Percent75
                    H(1, 0, 3) : H(0, 1, 4) : H(0, 2, 2) : P(3, 2) : H(0, 3, 4)
                Case HatchStyle.Percent80
                    H(1, 0, 7) : H(0, 1, 8) : H(0, 2, 4) : H(5, 2, 3) : H(0, 3, 8)
                Case HatchStyle.Percent90
                    ' Each R covers rows 1 to 3 or 5 to 7 in full width, leaving only a few gaps
                    ' in rows 0 and 4.
                    H(1, 0, 7) : R(0, 1, 8, 3) : H(0, 4, 4) : H(5, 4, 3) : R(0, 5, 8, 3)
                Case HatchStyle.LightDownwardDiagonal  ' //////
                    P(0, 0) : P(1, 1) : P(2, 2) : P(3, 3)
                Case HatchStyle.LightUpwardDiagonal  ' \\\\\\
                    P(3, 0) : P(2, 1) : P(1, 2) : P(0, 3)
                Case HatchStyle.DarkDownwardDiagonal  ' ///////
                    H(0, 0, 2) : H(1, 1, 2) : H(2, 2, 2) : P(3, 3) : P(0, 3)
                Case HatchStyle.DarkUpwardDiagonal  ' \\\\\\\
                    P(0, 0) : P(3, 0) : H(2, 1, 2) : H(1, 2, 2) : H(0, 3, 2)
                Case HatchStyle.WideDownwardDiagonal  ' ////////
                    H(0, 0, 2) : H(1, 1, 2) : H(2, 2, 2) : H(3, 3, 2) : H(4, 4, 2) : P(5, 5) : P(0, 5)
                Case HatchStyle.WideUpwardDiagonal  ' \\\\\\\\\
                    P(0, 0) : P(5, 0) : H(4, 1, 2) : H(3, 2, 2) : H(2, 3, 2) : H(1, 4, 2) : H(0, 5, 2)
                Case HatchStyle.LightVertical
                    P(0, 0)
                Case HatchStyle.LightHorizontal
                    P(0, 0)
                Case HatchStyle.NarrowVertical
                    V(0, 0, 2)
                Case HatchStyle.NarrowHorizontal
                    H(0, 0, 2)
                Case HatchStyle.DarkVertical
                    R(0, 0, 2, 2)
                Case HatchStyle.DarkHorizontal
                    R(0, 0, 2, 2)
                Case HatchStyle.DashedDownwardDiagonal  ' .../.../.../
                    P(0, 0) : P(1, 1) : P(2, 2) : P(3, 3)
                Case HatchStyle.DashedUpwardDiagonal  ' ...\...\...\
                    P(3, 0) : P(2, 1) : P(1, 2) : P(0, 3)
                Case HatchStyle.DashedHorizontal  ' ... ...
                    ' The dash in row 0 covers columns 0 to 3 and the dash in row 4 covers columns
                    ' 4 to 7, so alternate rows of dashes are offset by half a tile.
                    H(0, 0, 4) : H(4, 4, 4)
                Case HatchStyle.DashedVertical  ' |.|.|.|.|.|
                    V(0, 0, 4) : V(4, 4, 4)
                Case HatchStyle.SmallConfetti  ' ...../
                    P(0, 0) : P(3, 1) : P(6, 2) : P(2, 3) : P(7, 4) : P(4, 5) : P(1, 6) : P(5, 7)
                Case HatchStyle.LargeConfetti  ' .:."'.
                    R(0, 0, 2, 2) : R(3, 1, 2, 2) : R(6, 2, 2, 2) : R(2, 4, 2, 2) : R(4, 6, 2, 2) : V(0, 5, 2) : V(7, 5, 2)
                Case HatchStyle.ZigZag  ' \/\/\/\/
                    H(0, 0, 2) : P(2, 1) : P(3, 2) : H(4, 3, 2) : P(6, 2) : P(7, 1)
                Case HatchStyle.Wave  ' ~~~~
                    H(0, 0, 2) : P(2, 1) : P(4, 1) : H(5, 2, 2) : P(7, 1)
                Case HatchStyle.DiagonalBrick  ' |_/_/_
                    H(0, 0, 2) : P(0, 1) : P(7, 2) : P(6, 3) : P(5, 4) : P(4, 5) : P(3, 6) : P(6, 6) : P(2, 7) : P(7, 7)
                Case HatchStyle.HorizontalBrick  ' =_=_=
                    ' Full-width mortar rows at 0 and 4, with vertical joints at columns 0 and 4,
                    ' offset half a brick between courses.
                    H(0, 0, 8) : V(0, 1, 3) : H(0, 4, 8) : V(4, 5, 3)
                Case HatchStyle.Weave  ' |_|-|-
                    P(0, 0) : P(1, 1) : P(2, 2) : P(3, 3) : P(4, 4) : P(5, 5) : P(6, 6) : P(4, 0) : P(0, 4) : P(1, 5) : P(2, 6)
                    P(1, 7) : P(3, 7) : P(5, 7) : P(5, 3) : P(6, 2) : P(7, 1) : P(7, 3) : P(7, 5)
                Case HatchStyle.Plaid  ' +++
                    P(0, 0) : P(2, 0) : P(4, 0) : P(6, 0)
                    P(1, 1) : P(3, 1) : P(5, 1) : P(7, 1)
                    P(0, 2) : P(2, 2) : P(4, 2) : P(6, 2)
                    P(1, 3) : P(3, 3) : P(5, 3) : P(7, 3)
                    R(0, 4, 4, 4)
                Case HatchStyle.Divot  ' /'\//'\
                    P(1, 0) : P(0, 1) : P(1, 2) : P(4, 4) : P(5, 5) : P(4, 6)
                Case HatchStyle.DottedGrid  ' .....
                    P(0, 0) : P(2, 0) : P(4, 0) : P(6, 0)
                    P(0, 2) : P(0, 4) : P(0, 6)
                Case HatchStyle.DottedDiamond  ' ./.\.
                    P(0, 0) : P(2, 2) : P(6, 2) : P(4, 4) : P(2, 6) : P(6, 6)
                Case HatchStyle.Shingle  '  ||////
                    V(0, 0, 3) : P(1, 3) : P(2, 4) : H(3, 5, 2) : P(5, 4) : P(6, 3) : P(7, 2) : H(5, 6, 2) : P(7, 7)
                Case HatchStyle.Trellis  ' +-+-----
                    H(0, 0, 4) : H(0, 1, 2) : H(0, 2, 4) : H(2, 3, 2)
                Case HatchStyle.Sphere  ' oo
                    H(1, 0, 3) : H(5, 0, 3) : P(0, 1) : H(3, 1, 2) : R(0, 2, 5, 2) : H(5, 4, 3) : H(1, 4, 3) : P(4, 5) : P(7, 5) : P(0, 5) : R(4, 6, 4, 2) : V(0, 6, 2)
                Case HatchStyle.SmallGrid  ' ::::  ; smaller pattern
                    H(0, 0, 4) : V(0, 1, 3)
                Case HatchStyle.SmallCheckerBoard  ' []
                    ' Two 2 by 2 blocks on the diagonal of a 4 by 4 tile repeat into a
                    ' checkerboard of 2-unit squares.
                    R(0, 0, 2, 2) : R(2, 2, 2, 2)
                Case HatchStyle.LargeCheckerBoard  ' ####
                    R(0, 0, 4, 4) : R(4, 4, 4, 4)
                Case HatchStyle.OutlinedDiamond  ' <>
                    P(0, 0) : P(1, 1) : P(2, 2) : P(3, 3) : P(4, 4) : P(5, 5) : P(6, 6)
                    P(7, 7) : P(1, 7) : P(2, 6) : P(3, 5) : P(5, 3) : P(6, 2) : P(7, 1)
                Case HatchStyle.SolidDiamond  '  /\
                    P(3, 0) : H(2, 1, 3) : H(1, 2, 5) : H(0, 3, 7) : H(1, 4, 5) : H(2, 5, 3) : P(3, 6)
                ' Used for Cross and any other unlisted style: a full-width row and a full-height
                ' column make an 8-unit grid.
                Case Else  '  +
                    H(0, 0, 8) : V(0, 1, 7)
            End Select
        End Sub
        ''' <summary>
        ''' Writes a horizontal run of len cells, one unit tall, starting at (x, y).
        ''' </summary>
        Private Sub H(ByVal x As Single, ByVal y As Single, ByVal len As Single)
            Me.WriteStartElement("rect")
            Me.WriteAttrVal("x", x)
            Me.WriteAttrVal("y", y)
            Me.WriteAttrVal("width", len)
            Me.WriteAttrVal("height", "1")
            Me.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Returns the tile width and height for a style, and any style not listed gets 8 by 8.
        ''' Changing a size here without changing the matching cells in GenerateHatchPattern shifts
        ''' or clips the hatch.
        ''' </summary>
        Public Overridable Function HatchPatternSize(ByVal style As HatchStyle) As SizeF
            Select Case style
                Case HatchStyle.Horizontal
                    ' One unit wide and 8 tall, so a single cell gives one horizontal line every 8
                    ' rows.
                    Return New SizeF(1, 8)
                Case HatchStyle.Vertical
                    Return New SizeF(8, 1)
                Case HatchStyle.Percent20, HatchStyle.Percent25, HatchStyle.Percent30, _
                    HatchStyle.Percent60, HatchStyle.Percent70, HatchStyle.Percent75
                    Return New SizeF(4, 4)
                Case HatchStyle.LightDownwardDiagonal, HatchStyle.LightUpwardDiagonal, HatchStyle.DarkDownwardDiagonal, _
                     HatchStyle.DarkUpwardDiagonal, HatchStyle.Trellis, HatchStyle.SmallGrid, HatchStyle.SmallCheckerBoard
                    Return New SizeF(4, 4)
                Case HatchStyle.Percent50, HatchStyle.NarrowVertical, HatchStyle.NarrowHorizontal
                    ' A 2 by 2 tile; with NarrowVertical's two-cell vertical run, every other
                    ' column is filled.
                    Return New SizeF(2, 2)
                Case HatchStyle.Percent80, HatchStyle.ZigZag, HatchStyle.Wave
                    Return New SizeF(8, 4)
                Case HatchStyle.WideDownwardDiagonal, HatchStyle.WideUpwardDiagonal
                    Return New SizeF(6, 6)
                Case HatchStyle.LightVertical, HatchStyle.DarkVertical
                    ' A 4 by 1 tile; LightVertical's single cell becomes one vertical line every 4
                    ' columns.
                    Return New SizeF(4, 1)
                Case HatchStyle.LightHorizontal, HatchStyle.DarkHorizontal
                    Return New SizeF(1, 4)
                Case HatchStyle.DashedDownwardDiagonal, HatchStyle.DashedUpwardDiagonal
                    ' A 4 by 8 tile where the cells fill only rows 0 to 3, so each diagonal dash
                    ' is followed by 4 empty rows.
                    Return New SizeF(4, 8)
                Case Else
                    Return New SizeF(8, 8)
            End Select
        End Function
        ''' <summary>
        ''' Writes a single unit square at (x, y).
        ''' </summary>
        Private Sub P(ByVal x As Single, ByVal y As Single)
            Me.WriteStartElement("rect")
            Me.WriteAttrVal("x", x)
            Me.WriteAttrVal("y", y)
            Me.WriteAttrVal("width", "1")
            Me.WriteAttrVal("height", "1")
            Me.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Writes a w by h block of cells with its corner at (x, y).
        ''' </summary>
        Private Sub R(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
            Me.WriteStartElement("rect")
            Me.WriteAttrVal("x", x)
            Me.WriteAttrVal("y", y)
            Me.WriteAttrVal("width", w)
            Me.WriteAttrVal("height", h)
            Me.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Writes a vertical run of len cells, one unit wide, starting at (x, y).
        ''' </summary>
        Private Sub V(ByVal x As Single, ByVal y As Single, ByVal len As Single)
            Me.WriteStartElement("rect")
            Me.WriteAttrVal("x", x)
            Me.WriteAttrVal("y", y)
            Me.WriteAttrVal("width", "1")
            Me.WriteAttrVal("height", len)
            Me.WriteEndElement()
        End Sub
    End Class
End Namespace

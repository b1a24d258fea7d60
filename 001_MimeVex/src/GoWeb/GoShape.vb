Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GoWeb

    ''' <summary>
    ''' An object drawn as a path with a pen and a brush. The pen and brush are kept as shared,
    ''' serialisable infos, so equal pens give the same info instance.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class GoShape
        Inherits GoObject

        ''' <summary>
        ''' Sub-hints passed to Changed and matched again in ChangeValue to tell a pen change from a
        ''' brush change.
        ''' </summary>
        Public Const ChangedPen As Integer = 1101
        Public Const ChangedBrush As Integer = 1102

        Public Sub New()
            MyBase.New()
            ' Every new shape starts with the interned info for a black pen and no brush.
            myPenInfo = GetPenInfo(Pens.Black)
        End Sub

#Region " Pen and brush "

        Public Property Pen() As Pen
            Get
                If myPenInfo Is Nothing Then Return Nothing
                ' Returns the info's cached Pen, the same object for every shape whose pen
                ' settings are equal.
                Return myPenInfo.GetPen()
            End Get
            Set(ByVal value As Pen)
                ' The info is interned, so pens with equal settings yield the same instance. The
                ' reference test therefore turns setting an equal pen into a no-op with no Changed
                ' event. The cached path is dropped so the next GetPath builds it afresh.
                Dim info As GoPenInfo = GetPenInfo(value)
                Dim old As GoPenInfo = myPenInfo
                If old IsNot info Then
                    myPenInfo = info
                    ResetPath()
                    Changed(ChangedPen, 0, old, NullRect, 0, info, NullRect)
                End If
            End Set
        End Property

        Public Property Brush() As Brush
            Get
                If myBrushInfo Is Nothing Then Return Nothing
                Return myBrushInfo.GetBrush()
            End Get
            Set(ByVal value As Brush)
                ' Interned and compared by reference like Pen. The brush does not affect the
                ' outline, so the path is kept.
                Dim info As GoBrushInfo = GetBrushInfo(value)
                Dim old As GoBrushInfo = myBrushInfo
                If old IsNot info Then
                    myBrushInfo = info
                    Changed(ChangedBrush, 0, old, NullRect, 0, info, NullRect)
                End If
            End Set
        End Property

        ''' <summary>
        ''' 0 when there is no pen. Paint bounds, hit tests and the shadow pen all use this width.
        ''' </summary>
        Friend ReadOnly Property InternalPenWidth() As Single
            Get
                If myPenInfo Is Nothing Then Return 0
                Return myPenInfo.Width
            End Get
        End Property

        Public ReadOnly Property PenWidth() As Single
            Get
                Return InternalPenWidth
            End Get
        End Property

        ''' <summary>
        ''' Undo and redo go through the Pen and Brush setters. The info's own pen or brush is read
        ''' back and interned again, which yields an info with the same settings.
        ''' </summary>
        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            Select Case e.SubHint
                Case ChangedPen
                    Dim info As GoPenInfo = TryCast(e.GetValue(undo), GoPenInfo)
                    Pen = If(info Is Nothing, Nothing, info.GetPen())
                Case ChangedBrush
                    Dim info As GoBrushInfo = TryCast(e.GetValue(undo), GoBrushInfo)
                    Brush = If(info Is Nothing, Nothing, info.GetBrush())
                Case Else
                    MyBase.ChangeValue(e, undo)
            End Select
        End Sub

#End Region

#Region " Path "

        ''' <summary>The outline of the shape; the default is the rectangle of the bounds.</summary>
        Public Overridable Function MakePath() As GraphicsPath
            ' A plain rectangle of the current bounds. Subclasses replace this, and GetPath caches
            ' whatever it returns.
            Dim path As New GraphicsPath(FillMode.Winding)
            path.AddRectangle(Bounds)
            Return path
        End Function

        Public Function GetPath() As GraphicsPath
            ' The cached instance itself is returned. Paint clones it before translating the
            ' shadow so the cache is not moved.
            If myPath Is Nothing Then myPath = MakePath()
            Return myPath
        End Function

        Public Sub ResetPath()
            myPath = Nothing
        End Sub

        ''' <summary>
        ''' The path is built from Bounds, so it must be discarded before the base class reports the
        ''' new bounds.
        ''' </summary>
        Protected Overrides Sub OnBoundsChanged(ByVal old As RectangleF)
            ResetPath()
            MyBase.OnBoundsChanged(old)
        End Sub

        Public Overrides Function CopyObject(ByVal env As GoCopyDictionary) As GoObject
            ' When env already holds a copy of this shape, that copy is returned so shared
            ' references copy once. The copy's cached path is cleared so it is built from the
            ' copy's own bounds.
            Dim done As GoObject = TryCast(env(Me), GoObject)
            If done IsNot Nothing Then Return done
            Dim c As GoShape = CType(MyBase.CopyObject(env), GoShape)
            c.myPath = Nothing
            Return c
        End Function

        Public Overrides Function ExpandPaintBounds(ByVal rect As RectangleF, ByVal view As GoView) As RectangleF
            ' Half the pen width on every side, because the stroke is centred on the outline. A
            ' pen of width 4 grows the rectangle by 2 on each side.
            Dim w As Single = InternalPenWidth / 2
            InflateRect(rect, w, w)
            Return MyBase.ExpandPaintBounds(rect, view)
        End Function

        ''' <summary>
        ''' A rectangle test over the bounds grown by half the pen width, with edges included; the
        ''' path is not consulted. With bounds (0,0,10,10) and pen width 2, x from -1 to 11 counts
        ''' as inside.
        ''' </summary>
        Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
            Dim r As RectangleF = Bounds
            Dim w As Single = InternalPenWidth / 2
            InflateRect(r, w, w)
            Return p.X >= r.X AndAlso p.X <= r.Right AndAlso p.Y >= r.Y AndAlso p.Y <= r.Bottom
        End Function

        Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
            ' The shadow is drawn first so the shape covers it. A clone is translated by the
            ' view's shadow offset. A filled shape casts a filled shadow; an unfilled one casts
            ' only a stroked outline in the shadow pen. With neither pen nor brush there is no
            ' shadow.
            Dim path As GraphicsPath = GetPath()
            If Shadowed Then
                Dim s As SizeF = GetShadowOffset(view)
                Dim m As New Matrix()
                m.Translate(s.Width, s.Height)
                Dim sp As GraphicsPath = CType(path.Clone(), GraphicsPath)
                sp.Transform(m)
                If Brush IsNot Nothing Then
                    DrawPath(g, view, Nothing, GetShadowBrush(view), sp)
                ElseIf Pen IsNot Nothing Then
                    DrawPath(g, view, GetShadowPen(view, InternalPenWidth), Nothing, sp)
                End If
            End If
            DrawPath(g, view, Pen, Brush, path)
        End Sub

#End Region

#Region " Shared drawing helpers "

        Public Shared Sub DrawPath(ByVal g As Graphics, ByVal view As GoView, ByVal pen As Pen, ByVal brush As Brush, ByVal path As GraphicsPath)
            ' Nothing to draw without a path. The fill goes first so the outline stays on top, and
            ' a missing pen or brush skips that step.
            If path Is Nothing Then Return
            If brush IsNot Nothing Then g.FillPath(brush, path)
            If pen IsNot Nothing Then g.DrawPath(pen, path)
        End Sub

        Public Shared Sub DrawLine(ByVal g As Graphics, ByVal view As GoView, ByVal pen As Pen, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
            If pen IsNot Nothing Then g.DrawLine(pen, x1, y1, x2, y2)
        End Sub

        Public Shared Sub DrawEllipse(ByVal g As Graphics, ByVal view As GoView, ByVal pen As Pen, ByVal brush As Brush, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
            If brush IsNot Nothing Then g.FillEllipse(brush, x, y, w, h)
            If pen IsNot Nothing Then g.DrawEllipse(pen, x, y, w, h)
        End Sub

        Public Shared Sub DrawRectangle(ByVal g As Graphics, ByVal view As GoView, ByVal pen As Pen, ByVal brush As Brush, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
            If brush IsNot Nothing Then g.FillRectangle(brush, x, y, w, h)
            If pen IsNot Nothing Then g.DrawRectangle(pen, x, y, w, h)
        End Sub

        Public Shared Function NewPen(ByVal c As Color, ByVal width As Single) As Pen
            Return New Pen(c, width)
        End Function

        Public Shared Function GetPenWidth(ByVal pen As Pen) As Single
            If pen Is Nothing Then Return 0
            Return pen.Width
        End Function

        ''' <summary>
        ''' The view plays no part in the width; this gives the same result as the overload without
        ''' a view.
        ''' </summary>
        Public Shared Function GetPenWidth(ByVal pen As Pen, ByVal view As GoView) As Single
            Return GetPenWidth(pen)
        End Function

        ''' <summary>
        ''' Captures the pen's settings and returns the interned info for them. A Nothing pen gives
        ''' a Nothing info, meaning no stroke.
        ''' </summary>
        Public Shared Function GetPenInfo(ByVal pen As Pen) As GoPenInfo
            If pen Is Nothing Then Return Nothing
            Return GoPenInfo.Intern(New GoPenInfo(pen))
        End Function

        ''' <summary>
        ''' Like GetPenInfo. Brush types that GoBrushInfo does not handle raise an ArgumentException
        ''' from its constructor.
        ''' </summary>
        Public Shared Function GetBrushInfo(ByVal brush As Brush) As GoBrushInfo
            If brush Is Nothing Then Return Nothing
            Return GoBrushInfo.Intern(New GoBrushInfo(brush))
        End Function

#End Region

#Region " Infos "

        ''' <summary>The settings of a pen, shared between equal pens.</summary>
        <Serializable()> _
        Public NotInheritable Class GoPenInfo
            ''' <summary>
            ''' Copies the settings, so later changes to p do not reach the info. A dash pattern is
            ''' stored only for DashStyle.Custom, so other pens carry none in their key.
            ''' </summary>
            Friend Sub New(ByVal p As Pen)
                myColor = p.Color
                myWidth = p.Width
                myDashStyle = p.DashStyle
                myAlignment = p.Alignment
                myLineJoin = p.LineJoin
                myStartCap = p.StartCap
                myEndCap = p.EndCap
                myMiterLimit = p.MiterLimit
                If p.DashStyle = DashStyle.Custom Then myDashPattern = p.DashPattern
            End Sub

            Public ReadOnly Property Width() As Single
                Get
                    Return myWidth
                End Get
            End Property

            Public ReadOnly Property Color() As Color
                Get
                    Return myColor
                End Get
            End Property

            Public ReadOnly Property DashStyle() As DashStyle
                Get
                    Return myDashStyle
                End Get
            End Property

            ''' <summary>One pen per info, so every reader of a shape's Pen gets the same object.</summary>
            Public Function GetPen() As Pen
                ' Built once per info and shared. myPen is not serialised, so a deserialised info
                ' builds a fresh pen on first use.
                If myPen Is Nothing Then myPen = MakePen()
                Return myPen
            End Function

            Private Function MakePen() As Pen
                Dim p As New Pen(myColor, myWidth)
                p.DashStyle = myDashStyle
                If myDashPattern IsNot Nothing Then p.DashPattern = myDashPattern
                p.Alignment = myAlignment
                p.LineJoin = myLineJoin
                p.StartCap = myStartCap
                p.EndCap = myEndCap
                p.MiterLimit = myMiterLimit
                Return p
            End Function

            ''' <summary>
            ''' Joins every setting into one string. Numbers use the invariant culture so the key
            ''' does not depend on the current culture. The colour enters as ARGB, so Color.Red and
            ''' Color.FromArgb(255,255,0,0) produce the same key.
            ''' </summary>
            Private Function Key() As String
                Dim pat As String = ""
                If myDashPattern IsNot Nothing Then
                    For Each f As Single In myDashPattern
                        pat &= f.ToString(Globalization.CultureInfo.InvariantCulture) & ";"
                    Next
                End If
                Return String.Join("|", New String() {myColor.ToArgb().ToString(), myWidth.ToString(Globalization.CultureInfo.InvariantCulture), CInt(myDashStyle).ToString(), CInt(myAlignment).ToString(), CInt(myLineJoin).ToString(), CInt(myStartCap).ToString(), CInt(myEndCap).ToString(), myMiterLimit.ToString(Globalization.CultureInfo.InvariantCulture), pat})
            End Function

            ''' <summary>
            ''' Equality and GetHashCode both use Key, which lets the intern table treat infos with
            ''' equal settings as one entry.
            ''' </summary>
            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Dim o As GoPenInfo = TryCast(obj, GoPenInfo)
                Return o IsNot Nothing AndAlso o.Key() = Key()
            End Function

            Public Overrides Function GetHashCode() As Integer
                Return Key().GetHashCode()
            End Function

            ''' <summary>
            ''' The table is a set whose keys are the infos themselves. The first info with a given
            ''' key becomes the canonical one and is returned for every later equal info. The lock
            ''' serialises concurrent callers. Entries are never removed.
            ''' </summary>
            Friend Shared Function Intern(ByVal info As GoPenInfo) As GoPenInfo
                SyncLock myTable
                    Dim found As GoPenInfo = TryCast(myTable(info), GoPenInfo)
                    If found IsNot Nothing Then Return found
                    myTable(info) = info
                    Return info
                End SyncLock
            End Function

            ''' <summary>
            ''' Shared by every shape in the process. As a Shared field it is not part of any
            ''' serialised info.
            ''' </summary>
            Private Shared myTable As New Hashtable()
            <NonSerialized()> _
            Private myPen As Pen
            Private myColor As Color
            Private myWidth As Single
            Private myDashStyle As DashStyle
            Private myDashPattern As Single()
            Private myAlignment As PenAlignment
            Private myLineJoin As LineJoin
            Private myStartCap As LineCap
            Private myEndCap As LineCap
            Private myMiterLimit As Single
        End Class

        ''' <summary>
        ''' The settings of a solid, hatch, texture, linear gradient or path gradient brush,
        ''' shared between equal brushes.
        ''' </summary>
        <Serializable()> _
        Public NotInheritable Class GoBrushInfo
            ''' <summary>
            ''' myKind records the brush type: 1 solid, 2 hatch, 3 texture, 4 linear gradient, 5
            ''' path gradient. Any other Brush type throws.
            ''' </summary>
            Friend Sub New(ByVal b As Brush)
                If TypeOf b Is SolidBrush Then
                    myKind = 1
                    myColor = DirectCast(b, SolidBrush).Color
                ElseIf TypeOf b Is HatchBrush Then
                    Dim h As HatchBrush = DirectCast(b, HatchBrush)
                    myKind = 2
                    myHatchStyle = h.HatchStyle
                    myColor = h.ForegroundColor
                    myColor2 = h.BackgroundColor
                ElseIf TypeOf b Is TextureBrush Then
                    Dim t As TextureBrush = DirectCast(b, TextureBrush)
                    myKind = 3
                    ' The image is kept by reference. Key and Equals compare it by identity, not
                    ' by content.
                    myImage = t.Image
                    myWrapMode = t.WrapMode
                    myMatrix = t.Transform.Elements
                ElseIf TypeOf b Is LinearGradientBrush Then
                    Dim l As LinearGradientBrush = DirectCast(b, LinearGradientBrush)
                    myKind = 4
                    myColor = l.LinearColors(0)
                    myColor2 = l.LinearColors(1)
                    myRect = l.Rectangle
                    myWrapMode = l.WrapMode
                    myMatrix = l.Transform.Elements
                    ' An ArgumentException from reading Blend is swallowed. myFactors then stays
                    ' Nothing, and the rebuilt brush gets no blend.
                    Try
                        Dim bl As Blend = l.Blend
                        If bl IsNot Nothing Then
                            myFactors = bl.Factors
                            myPositions = bl.Positions
                        End If
                    Catch ex As ArgumentException
                    End Try
                ElseIf TypeOf b Is PathGradientBrush Then
                    Dim pg As PathGradientBrush = DirectCast(b, PathGradientBrush)
                    myKind = 5
                    myRect = pg.Rectangle
                    myColor = pg.CenterColor
                    myCenter = pg.CenterPoint
                    mySurround = pg.SurroundColors
                    myWrapMode = pg.WrapMode
                Else
                    Throw New ArgumentException("Unsupported brush type: " & b.GetType().Name)
                End If
            End Sub

            ''' <summary>One brush per info, so every reader of a shape's Brush gets the same object.</summary>
            Public Function GetBrush() As Brush
                If myBrush Is Nothing Then myBrush = MakeBrush()
                Return myBrush
            End Function

            Private Function MakeBrush() As Brush
                ' Case Else serves kind 5. It rebuilds the gradient over an ellipse inscribed in
                ' myRect, with the stored centre and surround colours.
                Select Case myKind
                    Case 1
                        Return New SolidBrush(myColor)
                    Case 2
                        Return New HatchBrush(myHatchStyle, myColor, myColor2)
                    Case 3
                        Dim t As New TextureBrush(myImage, myWrapMode)
                        ' The six stored elements are the affine matrix, restored in the order
                        ' Transform.Elements gave them.
                        t.Transform = New Matrix(myMatrix(0), myMatrix(1), myMatrix(2), myMatrix(3), myMatrix(4), myMatrix(5))
                        Return t
                    Case 4
                        ' Built at angle 0 over the stored rectangle. The original orientation
                        ' comes back through the restored Transform.
                        Dim l As New LinearGradientBrush(myRect, myColor, myColor2, 0.0F)
                        l.WrapMode = myWrapMode
                        l.Transform = New Matrix(myMatrix(0), myMatrix(1), myMatrix(2), myMatrix(3), myMatrix(4), myMatrix(5))
                        If myFactors IsNot Nothing Then
                            ' A Blend sized to the factor count. Positions were read together with
                            ' the factors, so both arrays have that length.
                            Dim bl As New Blend(myFactors.Length)
                            bl.Factors = myFactors
                            bl.Positions = myPositions
                            l.Blend = bl
                        End If
                        Return l
                    Case Else
                        Dim path As New GraphicsPath()
                        path.AddEllipse(myRect)
                        Dim pg As New PathGradientBrush(path)
                        pg.CenterColor = myColor
                        pg.CenterPoint = myCenter
                        If mySurround IsNot Nothing Then pg.SurroundColors = mySurround
                        Return pg
                End Select
            End Function

            Public ReadOnly Property Color() As Color
                Get
                    Return myColor
                End Get
            End Property

            ''' <summary>
            ''' Fields a brush kind does not use keep their defaults and add the same text every
            ''' time, so only the settings that kind uses tell keys apart. Numbers use the invariant
            ''' culture, as in the pen key.
            ''' </summary>
            Private Function Key() As String
                Dim sb As New System.Text.StringBuilder()
                sb.Append(myKind).Append("|").Append(myColor.ToArgb()).Append("|").Append(myColor2.ToArgb()).Append("|").Append(CInt(myHatchStyle))
                sb.Append("|").Append(myRect.ToString()).Append("|").Append(myCenter.ToString()).Append("|").Append(CInt(myWrapMode))
                If myMatrix IsNot Nothing Then
                    For Each f As Single In myMatrix
                        sb.Append(",").Append(f.ToString(Globalization.CultureInfo.InvariantCulture))
                    Next
                End If
                If mySurround IsNot Nothing Then
                    For Each c As Color In mySurround
                        sb.Append(";").Append(c.ToArgb())
                    Next
                End If
                If myFactors IsNot Nothing Then
                    For i As Integer = 0 To myFactors.Length - 1
                        ' Relies on myPositions being as long as myFactors, which holds because
                        ' both came from one Blend.
                        sb.Append("/").Append(myFactors(i).ToString(Globalization.CultureInfo.InvariantCulture)).Append(":").Append(myPositions(i).ToString(Globalization.CultureInfo.InvariantCulture))
                    Next
                End If
                ' The image enters through its identity hash code. Two different images can share
                ' that code, which is why Equals also compares the references.
                If myImage IsNot Nothing Then sb.Append("#").Append(System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(myImage))
                Return sb.ToString()
            End Function

            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Dim o As GoBrushInfo = TryCast(obj, GoBrushInfo)
                Return o IsNot Nothing AndAlso (o.myImage Is myImage) AndAlso o.Key() = Key()
            End Function

            Public Overrides Function GetHashCode() As Integer
                Return Key().GetHashCode()
            End Function

            ''' <summary>
            ''' Same scheme as GoPenInfo.Intern, with its own table for brush infos.
            ''' </summary>
            Friend Shared Function Intern(ByVal info As GoBrushInfo) As GoBrushInfo
                SyncLock myTable
                    Dim found As GoBrushInfo = TryCast(myTable(info), GoBrushInfo)
                    If found IsNot Nothing Then Return found
                    myTable(info) = info
                    Return info
                End SyncLock
            End Function

            Private Shared myTable As New Hashtable()
            ''' <summary>
            ''' Not serialised; GetBrush builds it again after deserialisation.
            ''' </summary>
            <NonSerialized()> _
            Private myBrush As Brush
            Private myKind As Integer
            Private myColor As Color
            Private myColor2 As Color
            Private myHatchStyle As HatchStyle
            Private myImage As Image
            Private myWrapMode As WrapMode
            Private myMatrix As Single()
            Private myRect As RectangleF
            Private myCenter As PointF
            Private mySurround As Color()
            Private myFactors As Single()
            Private myPositions As Single()
        End Class

#End Region

        ''' <summary>
        ''' Nothing means no stroke. Otherwise it is always an interned info, which the Pen setter's
        ''' reference test depends on.
        ''' </summary>
        Private myPenInfo As GoPenInfo
        Private myBrushInfo As GoBrushInfo
        ''' <summary>
        ''' Not serialised. The setters for bounds, pen, corner and handle style clear it, and
        ''' GetPath rebuilds it on demand.
        ''' </summary>
        <NonSerialized()> _
        Private myPath As GraphicsPath
    End Class

    ''' <summary>A rectangle with rounded corners.</summary>
    <Serializable()> _
    Public Class GoRoundedRectangle
        Inherits GoRectangle

        Public Const ChangedCorner As Integer = 1151

        ''' <summary>
        ''' The old and new sizes travel through Changed in its rectangle slots, and ChangeValue
        ''' reads them back with e.GetSize. Setting an equal size does nothing.
        ''' </summary>
        Public Property Corner() As SizeF
            Get
                Return myCorner
            End Get
            Set(ByVal value As SizeF)
                Dim old As SizeF = myCorner
                If old <> value Then
                    myCorner = value
                    ResetPath()
                    Changed(ChangedCorner, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
                End If
            End Set
        End Property

        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            If e.SubHint = ChangedCorner Then
                Corner = e.GetSize(undo)
            Else
                MyBase.ChangeValue(e, undo)
            End If
        End Sub

        ''' <summary>
        ''' Built at offset 0. Paint builds its own offset copy for the shadow.
        ''' </summary>
        Public Overrides Function MakePath() As GraphicsPath
            Dim path As New GraphicsPath(FillMode.Winding)
            MakeRoundedRectangularPath(path, 0, 0, Bounds, Corner)
            Return path
        End Function

        ''' <summary>
        ''' The shadow path is built directly at the shadow offset rather than by cloning and
        ''' transforming the cached path. Otherwise this follows GoShape.Paint.
        ''' </summary>
        Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
            Dim path As GraphicsPath = GetPath()
            If Shadowed Then
                Dim s As SizeF = GetShadowOffset(view)
                Dim sp As New GraphicsPath(FillMode.Winding)
                MakeRoundedRectangularPath(sp, s.Width, s.Height, Bounds, Corner)
                If Brush IsNot Nothing Then
                    DrawPath(g, view, Nothing, GetShadowBrush(view), sp)
                ElseIf Pen IsNot Nothing Then
                    DrawPath(g, view, GetShadowPen(view, InternalPenWidth), Nothing, sp)
                End If
            End If
            DrawPath(g, view, Pen, Brush, path)
        End Sub

        ''' <summary>Adds a rectangle with arcs of the corner size, offset by offx/offy.</summary>
        Public Shared Sub MakeRoundedRectangularPath(ByVal path As GraphicsPath, ByVal offx As Single, ByVal offy As Single, ByVal r As RectangleF, ByVal corner As SizeF)
            ' The corner is clamped to half the width and height so opposite arcs never overlap.
            ' Bounds of 30x12 with corner 10x10 give cw=10 and ch=6, so each arc spans 20x12. A
            ' zero or negative size on either axis falls back to a plain rectangle.
            Dim x As Single = r.X + offx, y As Single = r.Y + offy
            Dim cw As Single = Math.Min(corner.Width, r.Width / 2), ch As Single = Math.Min(corner.Height, r.Height / 2)
            If cw <= 0 OrElse ch <= 0 Then
                path.AddRectangle(New RectangleF(x, y, r.Width, r.Height))
                Return
            End If
            path.StartFigure()
            ' Arcs run clockwise from the top-left corner (180°), then top-right (270°),
            ' bottom-right (0°) and bottom-left (90°). The path joins each arc to the next with a
            ' straight side, and CloseFigure adds the left side.
            path.AddArc(x, y, cw * 2, ch * 2, 180, 90)
            path.AddArc(x + r.Width - cw * 2, y, cw * 2, ch * 2, 270, 90)
            path.AddArc(x + r.Width - cw * 2, y + r.Height - ch * 2, cw * 2, ch * 2, 0, 90)
            path.AddArc(x, y + r.Height - ch * 2, cw * 2, ch * 2, 90, 90)
            path.CloseFigure()
        End Sub

        ''' <summary>
        ''' New rounded rectangles start with a 10x10 corner.
        ''' </summary>
        Private myCorner As SizeF = New SizeF(10, 10)
    End Class

    ''' <summary>An ellipse within the bounds.</summary>
    <Serializable()> _
    Public Class GoEllipse
        Inherits GoShape

        Public Overrides Function MakePath() As GraphicsPath
            Dim path As New GraphicsPath(FillMode.Winding)
            path.AddEllipse(Bounds)
            Return path
        End Function

        ''' <summary>
        ''' Tests the normalised ellipse equation over the bounds grown by half the pen width.
        ''' Bounds (0,0,20,10) with no pen give centre (10,5). (18,5) yields 0.64, which is inside;
        ''' (18,9) yields 1.28, which is outside. A zero-sized ellipse returns False before the
        ''' divisions.
        ''' </summary>
        Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
            Dim r As RectangleF = Bounds
            Dim w As Single = InternalPenWidth / 2
            InflateRect(r, w, w)
            If r.Width <= 0 OrElse r.Height <= 0 Then Return False
            Dim dx As Double = (p.X - (r.X + r.Width / 2)) / (r.Width / 2)
            Dim dy As Double = (p.Y - (r.Y + r.Height / 2)) / (r.Height / 2)
            Return dx * dx + dy * dy <= 1
        End Function

        ''' <summary>
        ''' The intersection of the line p1-p2 with the ellipse in rect that lies nearest p1.
        ''' </summary>
        Public Shared Function NearestIntersectionOnEllipse(ByVal rect As RectangleF, ByVal p1 As PointF, ByVal p2 As PointF, ByRef result As PointF) As Boolean
            ' Putting p1 + t·(p2−p1) into the ellipse equation gives qa·t² + qb·t + qc = 0. On
            ' failure result is p1 and the function returns False: for a flat rect, when p1 equals
            ' p2 (qa is 0), or when the line misses (discriminant below 0).
            Dim a As Double = rect.Width / 2, b As Double = rect.Height / 2
            If a <= 0 OrElse b <= 0 Then
                result = p1
                Return False
            End If
            Dim cx As Double = rect.X + a, cy As Double = rect.Y + b
            Dim x1 As Double = p1.X - cx, y1 As Double = p1.Y - cy
            Dim dx As Double = p2.X - p1.X, dy As Double = p2.Y - p1.Y
            Dim qa As Double = dx * dx / (a * a) + dy * dy / (b * b)
            Dim qb As Double = 2 * (x1 * dx / (a * a) + y1 * dy / (b * b))
            Dim qc As Double = x1 * x1 / (a * a) + y1 * y1 / (b * b) - 1
            If qa = 0 Then
                result = p1
                Return False
            End If
            Dim disc As Double = qb * qb - 4 * qa * qc
            If disc < 0 Then
                result = p1
                Return False
            End If
            Dim sq As Double = Math.Sqrt(disc)
            Dim t1 As Double = (-qb - sq) / (2 * qa), t2 As Double = (-qb + sq) / (2 * qa)
            ' The root with the smaller |t| is the crossing nearest p1 along the whole line, so it
            ' may lie before p1 or past p2. For rect (0,0,20,10), p1 (-10,5) and p2 (10,5): qa=4,
            ' qb=-8, qc=3, roots 0.5 and 1.5, so t=0.5 and the result is (0,5).
            Dim t As Double = If(Math.Abs(t1) <= Math.Abs(t2), t1, t2)
            result = New PointF(CSng(p1.X + t * dx), CSng(p1.Y + t * dy))
            Return True
        End Function
    End Class

    ''' <summary>An image scaled into the bounds.</summary>
    <Serializable()> _
    Public Class GoImage
        Inherits GoObject

        Public Const ChangedImage As Integer = 1201

        Public Property Image() As Image
            Get
                Return myImage
            End Get
            Set(ByVal value As Image)
                ' Compared by reference, so assigning the same Image object records no change.
                Dim old As Image = myImage
                If old IsNot value Then
                    myImage = value
                    Changed(ChangedImage, 0, old, NullRect, 0, value, NullRect)
                End If
            End Set
        End Property

        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            If e.SubHint = ChangedImage Then
                Image = CType(e.GetValue(undo), Image)
            Else
                MyBase.ChangeValue(e, undo)
            End If
        End Sub

        ''' <summary>
        ''' Without an image nothing is drawn, not even a shadow. The shadow is the offset bounds
        ''' rectangle filled solid, whatever the image's transparency. The image is then stretched
        ''' to the bounds.
        ''' </summary>
        Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
            If myImage Is Nothing Then Return
            Dim r As RectangleF = Bounds
            If Shadowed Then
                Dim s As SizeF = GetShadowOffset(view)
                g.FillRectangle(GetShadowBrush(view), r.X + s.Width, r.Y + s.Height, r.Width, r.Height)
            End If
            g.DrawImage(myImage, r)
        End Sub

        Private myImage As Image
    End Class

    ''' <summary>A selection or resize handle shown by a view.</summary>
    <Serializable()> _
    Public Class GoHandle
        Inherits GoShape
        Implements IGoHandle

        ''' <summary>
        ''' Handles are for display and dragging: they cannot be selected, resized or copied.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Selectable = False
            Resizable = False
            Copyable = False
        End Sub

        Public Property Style() As GoHandleStyle
            Get
                Return myStyle
            End Get
            Set(ByVal value As GoHandleStyle)
                ' Clearing the path makes the next paint use the new style. Unlike Pen, no Changed
                ' event is raised.
                myStyle = value
                ResetPath()
            End Set
        End Property

        Public Property HandleID() As Integer Implements IGoHandle.HandleID
            Get
                Return myHandleID
            End Get
            Set(ByVal value As Integer)
                myHandleID = value
            End Set
        End Property

        Public Property SelectedObject() As GoObject Implements IGoHandle.SelectedObject
            Get
                Return mySelectedObject
            End Get
            Set(ByVal value As GoObject)
                mySelectedObject = value
            End Set
        End Property

        ''' <summary>
        ''' The handle is its own GoObject, so code holding an IGoHandle can reach the drawn object.
        ''' </summary>
        Private ReadOnly Property IGoHandle_GoObject() As GoObject Implements IGoHandle.GoObject
            Get
                Return Me
            End Get
        End Property

        Public Overrides Function MakePath() As GraphicsPath
            Dim r As RectangleF = Bounds
            Dim path As New GraphicsPath(FillMode.Winding)
            ' A diamond joins the midpoints of the four sides. Bounds (97,47,6,6) give (100,47),
            ' (103,50), (100,53) and (97,50). Any other style draws the bounds rectangle.
            If myStyle = GoHandleStyle.Diamond Then
                path.AddPolygon(New PointF() {New PointF(r.X + r.Width / 2, r.Y), New PointF(r.Right, r.Y + r.Height / 2), New PointF(r.X + r.Width / 2, r.Bottom), New PointF(r.X, r.Y + r.Height / 2)})
            Else
                path.AddRectangle(r)
            End If
            Return path
        End Function

        Private myStyle As GoHandleStyle
        Private myHandleID As Integer
        ''' <summary>
        ''' Set by GoSelection's handle builders to the selected object the handle belongs to.
        ''' </summary>
        Private mySelectedObject As GoObject
    End Class

End Namespace

' Defines two serializable types: Phase, a range from Min to Max paired with a color and compared
' by value, and IndicatorSliderElliptical, a slider that draws its indicator along the radial line
' running from a GraduatedScale's center to the point for the slider's current value. With no
' scale, the base path is used. A figure is added to the path only when the scale is a
' GraduatedScale and the style is Bar or Triangles. Any other case leaves the path as it was
' passed in.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design
Imports System.Drawing.Imaging
Imports System.Security.Permissions

Namespace GoWeb.Instruments


#Region "Phase-Struct"
    ''' <summary>
    ''' Equality and hashing both use Min, Max and Color, so two separately built phases with the
    ''' same range and color count as equal.
    ''' </summary>
    <Serializable()> Public Class Phase

        Sub New(ByVal min As Double, ByVal max As Double, ByVal color As Color)
            myMin = min
            myMax = max
            myColor = color
        End Sub

        Private myMin As Double
        Public Property Min() As Double
            Get
                Return myMin
            End Get
            Set(ByVal Value As Double)
                myMin = Value
            End Set
        End Property

        Private myMax As Double
        Public Property Max() As Double
            Get
                Return myMax
            End Get
            Set(ByVal Value As Double)
                myMax = Value
            End Set
        End Property

        Private myColor As Color
        Public Property Color() As Color
            Get
                Return myColor
            End Get
            Set(ByVal Value As Color)
                myColor = Value
            End Set
        End Property

        Public Shared Operator =(ByVal x As Phase, ByVal y As Phase) As Boolean
            Return x.Min = y.Min AndAlso x.Max = y.Max AndAlso x.Color = y.Color
        End Operator

        Public Shared Operator <>(ByVal x As Phase, ByVal y As Phase) As Boolean
            Return x.Min <> y.Min OrElse x.Max <> y.Max OrElse x.Color <> y.Color
        End Operator

        ''' <summary>
        ''' Any argument that is not a Phase, including Nothing, gives False. Otherwise the
        ''' comparison is delegated to the = operator.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Not (TypeOf obj Is Phase) Then
                Return False
            End If

            Return Me = CType(obj, Phase)
        End Function

        ''' <summary>
        ''' XOR of the three field hashes. Equal phases have equal fields and so equal hashes, which
        ''' keeps this consistent with Equals.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return myMin.GetHashCode() Xor myMax.GetHashCode() Xor myColor.GetHashCode()
        End Function
    End Class
#End Region

#Region "IndicatorSlider-Class"
    <Serializable()> Public Class IndicatorSliderElliptical
        Inherits IndicatorSlider

        ''' <summary>
        ''' Width always lies along the radius and Height across it, so the indicator turns with the
        ''' value's angle around the scale center.
        ''' </summary>
        Protected Overrides Sub ComputePath(ByVal path As GraphicsPath)
            If Scale Is Nothing Then
                MyBase.ComputePath(path)
                Return
            End If

            Dim gs As GraduatedScale = TryCast(Scale, GraduatedScale)
            If gs IsNot Nothing Then
                Dim size As SizeF = Me.Dimensions
                Dim loc As PointF = Scale.GetPointForValue(Me.Value)
                Dim center As PointF = gs.Center
                Select Case Me.Style
                    Case IndicatorSliderStyle.Bar
                        ' The axis-aligned cases come first so that the slope computed below never
                        ' divides by zero. When the radius is vertical, width and height are
                        ' swapped so that Width still runs along the radius.
                        If loc.Y = center.Y Then
                            path.AddRectangle(New RectangleF(loc.X - size.Width / 2, loc.Y - size.Height / 2, size.Width, size.Height))
                        ElseIf loc.X = center.X Then
                            path.AddRectangle(New RectangleF(loc.X - size.Height / 2, loc.Y - size.Width / 2, size.Height, size.Width))
                        Else
                            ' s is the slope of the radius. width and width*s are the X and Y
                            ' parts of a half-Width step along the radius. height and -height/s
                            ' are the parts of a half-Height step across it. For example, with
                            ' s=1, Width=10 and Height=4: width≈3.54 and height≈1.41, which puts
                            ' the corners u and v at loc+(3.54,3.54)±(1.41,-1.41).
                            Dim s As Single = CSng(loc.Y - center.Y) / CSng(loc.X - center.X)
                            Dim width As Single = size.Width / 2 / CSng(Math.Sqrt(CDbl(1 + s * s)))
                            Dim height As Single = size.Height / 2 / CSng(Math.Sqrt(1 + 1 / (s * s)))
                            Dim p As New PointF(loc.X + width, loc.Y + width * s)
                            Dim u As New PointF(p.X + height, p.Y - height / s)
                            Dim v As New PointF(p.X - height, p.Y + height / s)
                            p = New PointF(loc.X - width, loc.Y - width * s)
                            Dim y As New PointF(p.X + height, p.Y - height / s)
                            Dim z As New PointF(p.X - height, p.Y + height / s)
                            path.AddLine(u, v)
                            path.AddLine(v, z)
                            path.AddLine(z, y)
                            path.AddLine(y, u)
                            path.CloseFigure()
                        End If
                    Case IndicatorSliderStyle.Triangles
                        ' Width is replaced so that the pair spans both tick lengths plus one
                        ' Height on each side. For example, with tick lengths 5 and 5 and Height
                        ' 4: Width=28, theight=min(14,4)=4 and tsep=20. The two triangle tips sit
                        ' 10 on either side of loc, and each base lies 4 farther out and is 4
                        ' wide.
                        size.Width = 2 * (gs.TickLengthLeft + gs.TickLengthRight + size.Height)
                        Dim theight As Single = Math.Min(size.Width / 2, size.Height)
                        Dim tsep As Single = size.Width - theight * 2
                        Dim a As PointF
                        Dim b As PointF
                        Dim c As PointF
                        Dim d As PointF
                        Dim e As PointF
                        Dim f As PointF
                        ' Tips a and d lie on the radius, tsep apart. Each triangle's base lies
                        ' theight beyond its tip, away from loc, so both triangles point inward
                        ' toward the value point.
                        If loc.X = center.X Then
                            a = New PointF(loc.X, loc.Y - tsep / 2)
                            b = New PointF(a.X + size.Height / 2, a.Y - theight)
                            c = New PointF(b.X - size.Height, b.Y)
                            d = New PointF(loc.X, loc.Y + tsep / 2)
                            e = New PointF(d.X + size.Height / 2, d.Y + theight)
                            f = New PointF(e.X - size.Height, e.Y)
                        ElseIf loc.Y = center.Y Then
                            a = New PointF(loc.X - tsep / 2, loc.Y)
                            b = New PointF(a.X - theight, a.Y + size.Height / 2)
                            c = New PointF(b.X, b.Y - size.Height)
                            d = New PointF(loc.X + tsep / 2, loc.Y)
                            e = New PointF(d.X + theight, d.Y + size.Height / 2)
                            f = New PointF(e.X, e.Y - size.Height)
                        Else
                            ' The same projection as in the Bar case. w and d1 step along the
                            ' radius, and h steps across it by half of Height.
                            Dim s As Single = CSng(loc.Y - center.Y) / CSng(loc.X - center.X)
                            Dim w As Single = tsep / 2 / CSng(Math.Sqrt(CDbl(1 + s * s)))
                            Dim d1 As Single = theight / CSng(Math.Sqrt(CDbl(1 + s * s)))
                            Dim h As Single = size.Height / 2 / CSng(Math.Sqrt(1 + 1 / (s * s)))
                            a = New PointF(loc.X + w, loc.Y + w * s)
                            b = New PointF(a.X + d1 + h, a.Y + d1 * s - h / s)
                            c = New PointF(a.X + d1 - h, a.Y + d1 * s + h / s)
                            d = New PointF(loc.X - w, loc.Y - w * s)
                            e = New PointF(d.X - d1 + h, d.Y - d1 * s - h / s)
                            f = New PointF(d.X - d1 - h, d.Y - d1 * s + h / s)
                        End If
                        ' Both triangles are traced as one closed figure. The a–d segment links
                        ' the two tips.
                        path.AddLine(a, b)
                        path.AddLine(b, c)
                        path.AddLine(c, a)
                        path.AddLine(a, d)
                        path.AddLine(d, e)
                        path.AddLine(e, f)
                        path.AddLine(f, d)
                        path.CloseFigure()
                End Select
            End If
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub
    End Class
#End Region

End Namespace

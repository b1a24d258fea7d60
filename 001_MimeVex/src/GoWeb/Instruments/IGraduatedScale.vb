Imports System.Drawing

Namespace GoWeb.Instruments

    ''' <summary>The contract of a scale that indicators read their positions from.</summary>
    Public Interface IGraduatedScale
        Property Maximum() As Double
        Property Minimum() As Double
        ReadOnly Property Range() As Double
        Property PenWidth() As Single
        Property TickLengthLeft() As Single
        Property TickLengthRight() As Single
        Property TickWidth() As Single
        ''' <summary>
        ''' The two end points come back through the ByRef arguments p1 and p2, not as a return
        ''' value.
        ''' </summary>
        Sub GetTickEnds(ByVal v As Double, ByVal isMajor As Boolean, ByRef p1 As PointF, ByRef p2 As PointF)
        Function GetValueAtPoint(ByVal p As PointF) As Double
        Function GetPointForValue(ByVal val As Double) As PointF
        ''' <summary>
        ''' Besides the Boolean result, a value is handed back through the ByRef argument val.
        ''' </summary>
        Function IntersectionWithLine(ByVal p1 As PointF, ByVal p2 As PointF, ByRef val As Double) As Boolean
    End Interface

    Public Enum GraduatedScaleLabelStyle
        ''' <summary>
        ''' The explicit values fix each member's integer, so reordering these members would not
        ''' change what a cast or stored number maps to.
        ''' </summary>
        Left = 0
        Right = 1
        AlternateStartLeft = 2
        AlternateStartRight = 3
    End Enum

    Public Enum IndicatorSliderStyle
        Bar = 0
        Triangles = 1
    End Enum

    Public Enum IndicatorNeedleStyle
        Line = 0
        Kite = 1
        Bar = 2
    End Enum

End Namespace

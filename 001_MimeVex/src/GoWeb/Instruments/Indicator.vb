' Draws a value marker against a graduated scale and lets the user drag it to a new value.
' Indicator holds the value, its scale and the quantization settings, and ChangeValue reapplies
' old or new values using the constants below. The setters other than ActionActivated record each
' real change with Changed under one of those constants. MakePath delegates to ComputePath, which
' subclasses fill from the scale's geometry. A drag runs OnActionActivated, then repeated
' OnActionAdjusted, then OnAction or OnActionCancelled, all sharing the saved original value.
' IndicatorSlider draws either a bar or a pair of triangles across the scale at the current value.
Option Strict On
Option Explicit On

#Region "Imports clause"
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
#End Region

Namespace GoWeb.Instruments

#Region "Indicator clas"
'*********************************************************
''' <summary>
''' An Indicator represents a value on a graduated scale.
''' </summary>
<Serializable()> _
Public MustInherit Class Indicator
    Inherits GoShape
    Implements IGoActionObject

    ''' <summary>
    ''' Sub-hints passed to Changed and matched again in ChangeValue. A subclass checks its own
    ''' hints before the base, so every number must stay unique across the hierarchy;
    ''' IndicatorSlider uses 13600 and 13601.
    ''' </summary>
    Public Const ChangedActionEnabled As Integer = 13305      'shared constant for ActionEnabled property
    Public Const ChangedQuantBase As Integer = 13303           'shared constant for QuantBase property
    Public Const ChangedQuantized As Integer = 13302           'shared constant for Quantized property 
    Public Const ChangedQuantUnit As Integer = 13304           'shared constant for QuantUnit property
    Public Const ChangedScale As Integer = 13301              'shared constant for Scale property
    Public Const ChangedValue As Integer = 13300              'shared constant for Value property
    Private isActivated As Boolean
    Private isQuantized As Boolean
    Private myActionEnabled As Boolean
    ''' <summary>
    ''' Captured by OnActionActivated; OnAction and OnActionCancelled restore it without recording
    ''' undo.
    ''' </summary>
    Private myOriginalValue As Double
    Private myQuantBase As Double
    ''' <summary>
    ''' Step between neighbouring quantized values; it starts at 1 to agree with the DefaultValue
    ''' attribute on QuantizeUnit.
    ''' </summary>
    Private myQuantUnit As Double = 1
    ''' <summary>
    ''' ComputePath and GetValueForPoint both read this. With no scale set, the path stays empty and
    ''' pointer input yields the current value.
    ''' </summary>
    Private myScale As IGraduatedScale
    Private myValue As Double

    ' *******************************************************************
    ' * Constructors 
    ' *******************************************************************

    Protected Sub New()
        MyBase.New()
        Selectable = False
        ' Because a brush is set, Paint draws the shadow filled rather than outlined.
        Brush = New SolidBrush(Color.Red)
    End Sub

    ' *******************************************************************
    ' * Serialization
    ' *******************************************************************

    Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
        ' Each case goes back through the public setter, so validation, path resets and change
        ' records run again. Undo True takes the old value; any sub-hint not listed falls through
        ' to the base.
        Select Case e.SubHint
            Case ChangedValue
                Value = CType(e.GetValue(undo), Double)
                Return
            Case ChangedScale
                Scale = CType(e.GetValue(undo), IGraduatedScale)
                Return
            Case ChangedQuantized
                Quantized = CType(e.GetValue(undo), Boolean)
                Return
            Case ChangedQuantBase
                QuantizeBase = CType(e.GetValue(undo), Double)
                Return
            Case ChangedQuantUnit
                QuantizeUnit = CType(e.GetValue(undo), Double)
                Return
            Case ChangedActionEnabled
                ActionEnabled = CType(e.GetValue(undo), Boolean)
                Return
        End Select
        MyBase.ChangeValue(e, undo)
    End Sub

    ''' <summary>
    ''' Subclasses add the outline for the current Value and Scale here. This base version adds
    ''' nothing, so MakePath returns an empty path for a plain Indicator.
    ''' </summary>
    Protected Overridable Sub ComputePath(ByVal path As GraphicsPath)
    End Sub

    Public Overrides Function CopyObject(ByVal env As GoCopyDictionary) As GoObject
        Dim newIndicator As Indicator = CType(MyBase.CopyObject(env), Indicator)
        ' The copy points at whatever the copy dictionary maps the original scale to, so a copied
        ' meter's indicator follows the copied scale.
        newIndicator.myScale = DirectCast(env.Item(myScale), IGraduatedScale)
        Return newIndicator
    End Function

    ' *******************************************************************
    ' * Methods
    ' *******************************************************************

    Public Overridable Function GetValueForPoint(ByVal p As PointF) As Double
        ' Without a Scale the current value is returned.
        If Scale Is Nothing Then Return Value
        ' The scale turns document coordinates into a raw value; the Value setter clamps and
        ' quantizes it later.
        Return Scale.GetValueAtPoint(p)
    End Function

    Public Overrides Function MakePath() As GraphicsPath
        Dim path As New GraphicsPath
        ' The path is rebuilt from the current Value and Scale; their setters call ResetPath so
        ' that this runs again.
        ComputePath(path)
        Return path
    End Function

    Public Overridable Sub OnAction(ByVal view As GoView, ByVal e As GoInputEventArgs) Implements IGoActionObject.OnAction
        ' Commits a drag as one undoable step. OnActionAdjusted moved Value without undo records,
        ' so Value may already equal d. In that case it is first reset to the saved original, also
        ' unrecorded, so the assignment inside the transaction differs and records original to d.
        ' Example: start at 10, release at 30: Value silently returns to 10, then becomes 30
        ' within the "adjusted value" transaction.
        Dim d As Double = GetValueForPoint(e.DocPoint)
        If Value = d Then
            Dim flag As Boolean = SkipsUndoManager
            SkipsUndoManager = True
            Value = myOriginalValue
            SkipsUndoManager = flag
        End If
        ' With no view the value is still set, just without a transaction.
        If view IsNot Nothing Then view.StartTransaction()
        Value = d
        If view IsNot Nothing Then view.FinishTransaction("adjusted value")
    End Sub

    Public Overridable Sub OnActionActivated(ByVal view As GoView, ByVal e As GoInputEventArgs) Implements IGoActionObject.OnActionActivated
        ' Saved before any adjustment so that a cancel, or the reset in OnAction, can return to
        ' it.
        myOriginalValue = Value
    End Sub

    Public Overridable Sub OnActionAdjusted(ByVal view As GoView, ByVal e As GoInputEventArgs) Implements IGoActionObject.OnActionAdjusted
        ' Only left-button drags with a scale move the value. Each step skips undo, so a drag
        ' leaves no trail of intermediate records.
        If e.Buttons = MouseButtons.Left AndAlso Scale IsNot Nothing Then
            Dim flag As Boolean = SkipsUndoManager
            SkipsUndoManager = True
            Value = GetValueForPoint(e.DocPoint)
            SkipsUndoManager = flag
        End If
    End Sub

    Public Overridable Sub OnActionCancelled(ByVal view As GoView) Implements IGoActionObject.OnActionCancelled
        Dim flag As Boolean = SkipsUndoManager
        SkipsUndoManager = True
        ' Restores the pre-drag value without a record; the saved flag is then put back so later
        ' edits are recorded as before.
        Value = myOriginalValue
        SkipsUndoManager = flag
    End Sub

    Public Overrides Function OnMouseOver(ByVal evt As GoInputEventArgs, ByVal view As GoView) As Boolean
        Return True
    End Function

    Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
        Dim path As GraphicsPath = GetPath()
        ' The shadow is drawn first, shifted by the view's shadow offset, so the real shape paints
        ' over it. A filled shape gets a filled shadow; otherwise an outline is drawn using the
        ' pen's width.
        If Shadowed Then
            Dim shadowoffset As SizeF = GetShadowOffset(view)
            g.TranslateTransform(shadowoffset.Width, shadowoffset.Height)
            If Brush IsNot Nothing Then
                Dim shadowbrush As Brush = GetShadowBrush(view)
                GoShape.DrawPath(g, view, Nothing, shadowbrush, path)
            ElseIf Pen IsNot Nothing Then
                Dim shadowpen As Pen = GetShadowPen(view, Pen.Width)
                GoShape.DrawPath(g, view, shadowpen, Nothing, path)
            End If
            ' Removes the offset so the shape itself is drawn at its true position.
            g.TranslateTransform(-shadowoffset.Width, -shadowoffset.Height)
        End If
        GoShape.DrawPath(g, view, Pen, Brush, path)
    End Sub

    ''' <summary>
    ''' This method is called in order to determine what the quantized value is when given an unquantized value. 
    ''' </summary>
    ''' <param name="val">the value to quantize</param>
    ''' <returns>returns the numerical value</returns>
    ''' <remarks>
    ''' If the new value is outside the scale, it will align to the closest 
    ''' quantized value within the scale.
    ''' </remarks>
    Public Overridable Function QuantizeValue(ByVal val As Double) As Double
        ' Rounds to the nearest value of the form QuantizeBase + k × QuantizeUnit, for values at
        ' or above the base, with ties going up. Example: base 0, unit 5: 13 gives chopped 3,
        ' which is at least 2.5, so the result is 13 − 3 + 5 = 15. A value of 12 gives 10.
        If Quantized Then
            Dim chopped As Double = (val - QuantizeBase) Mod QuantizeUnit
            If chopped = 0 Then
                Return val
            End If
            'align to the closest quantized value
            If chopped >= QuantizeUnit / 2 Then
                val = val - chopped + QuantizeUnit
            Else
                val = val - chopped
            End If
            Dim currentScale As IGraduatedScale = Me.Scale
            'didn't have a scale to verify new value
            If currentScale Is Nothing Then Return val
            ' Steps one unit back into the range. ValidValue clamps before calling, so rounding
            ' can carry the value at most half a unit outside. Example: Maximum 14 and a rounded
            ' 15 becomes 10.
            If val > currentScale.Maximum Then
                val = val - QuantizeUnit
            ElseIf val < currentScale.Minimum Then
                val = val + QuantizeUnit
            End If
        End If
        Return val
    End Function

    ''' <summary>
    ''' This method takes an unquantized value and returns a value that lies
    ''' within the scale of the indicator (if the indicator has a scale).
    ''' </summary>
    ''' <param name="val">the value to make valid</param>
    ''' <returns>the numerical value</returns>
    Public Overridable Function ValidValue(ByVal val As Double) As Double
        ' Clamps into Minimum..Maximum and then quantizes, letting QuantizeValue pull any
        ' overshoot back inside. Example: range 0 to 14, unit 5, input 20: clamped to 14, rounded
        ' to 15, stepped back to 10. Without a scale the value passes through unclamped and
        ' unquantized.
        Dim currentScale As IGraduatedScale = Me.Scale
        If currentScale IsNot Nothing Then
            If val > currentScale.Maximum Then
                val = currentScale.Maximum
            ElseIf val < currentScale.Minimum Then
                val = currentScale.Minimum
            End If
            val = Me.QuantizeValue(val)
        End If
        Return val
    End Function

    ' *******************************************************************
    ' * Properties
    ' *******************************************************************

    <Browsable(False)> _
    Public Overridable Property ActionActivated() As Boolean Implements IGoActionObject.ActionActivated
        Get
            Return isActivated
        End Get
        Set(ByVal value As Boolean)
            ' A plain flag with no change record, unlike the other settable properties here.
            isActivated = value
        End Set
    End Property

    <Category("Behavior")> _
    <Description("Whether the user can adjust the value of this indicator")> _
    <DefaultValue(False)> _
    Public Overridable Property ActionEnabled() As Boolean Implements IGoActionObject.ActionEnabled
        Get
            Return myActionEnabled
        End Get
        Set(ByVal value As Boolean)
            Dim old As Boolean = myActionEnabled
            ' Records only real changes. Old and new go in the object slots that ChangeValue reads
            ' back through GetValue; the quantization setters below follow the same pattern.
            If old <> value Then
                myActionEnabled = value
                Changed(ChangedActionEnabled, 0, old, NullRect, 0, value, NullRect)
            End If
        End Set
    End Property

    <Category("Behavior")> _
    <Description("Used as a base value in the modular function that determines quantized values.")> _
    <DefaultValue(0)> _
    Public Overridable Property QuantizeBase() As Double
        Get
            Return Me.myQuantBase
        End Get
        Set(ByVal value As Double)
            Dim old As Double = myQuantBase
            If old <> value Then
                ' The current Value is not requantized here; new settings take effect on the next
                ' Value assignment.
                myQuantBase = value
                Changed(ChangedQuantBase, 0, old, NullRect, 0, value, NullRect)
            End If
        End Set
    End Property

    <Category("Behavior")> _
    <Description("Determines whether the indicator forced to have discrete values.")> _
    <DefaultValue(False)> _
    Public Overridable Property Quantized() As Boolean
        Get
            Return Me.isQuantized
        End Get
        Set(ByVal value As Boolean)
            Dim old As Boolean = Me.isQuantized
            If old <> value Then
                Me.isQuantized = value
                Changed(ChangedQuantized, 0, old, NullRect, 0, value, NullRect)
            End If
        End Set
    End Property

    <Category("Behavior")> _
    <Description("The difference between two consecutive acceptable quantized values.")> _
    <DefaultValue(1)> _
    Public Overridable Property QuantizeUnit() As Double
        Get
            Return Me.myQuantUnit
        End Get
        Set(ByVal value As Double)
            Dim old As Double = myQuantUnit
            If old <> value Then
                myQuantUnit = value
                Changed(ChangedQuantUnit, 0, old, NullRect, 0, value, NullRect)
            End If
        End Set
    End Property

    <Description("The scale with which the indicator is associated.")> _
    Public Overridable Property Scale() As IGraduatedScale
        Get
            Return myScale
        End Get
        Set(ByVal value As IGraduatedScale)
            Dim old As IGraduatedScale = myScale
            ' Compared by reference, so assigning a distinct but equivalent scale still counts as
            ' a change.
            If old IsNot value Then
                myScale = value
                'need to reset the path
                ResetPath()
                Changed(ChangedScale, 0, old, NullRect, 0, value, NullRect)
            End If
        End Set
    End Property

    <Category("Appearance")> _
    <Description("The value that is indicated by the object.")> _
    <DefaultValue(0)> _
    Public Overridable Property Value() As Double
        Get
            Return myValue
        End Get
        Set(ByVal value As Double)
            Dim old As Double = myValue
            ' Both the stored value and the comparison use the validated result, so an input that
            ' clamps or rounds to the current value records nothing. Example: range 0 to 100 with
            ' Value 100: assigning 150 clamps to 100 and changes nothing.
            Dim newval As Double = ValidValue(value)
            If old <> newval Then
                myValue = newval
                'need to reset the path
                ResetPath()
                Changed(ChangedValue, 0, old, NullRect, 0, myValue, NullRect)
            End If
        End Set
    End Property

End Class 'Indicator
#End Region

#Region "IndicatorSlider class"
'*********************************************************
''' <summary>
''' An indicator in the shape of a bar or of two triangles.
''' </summary>
<Serializable()> _
Public Class IndicatorSlider
    Inherits Indicator

    ''' <summary>
    ''' Sub-hints for this class; ChangeValue checks them before deferring to Indicator's.
    ''' </summary>
    Public Const ChangedDimensions As Integer = 13600         'shared constant for Dimensions property
    Public Const ChangedStyle As Integer = 13601              'shared constant for Style property
    ''' <summary>
    ''' In both styles Width runs across the scale and Height runs along it, as ComputePath shows.
    ''' </summary>
    Private myDimensions As New SizeF(20, 10)
    Private myStyle As IndicatorSliderStyle

    ' *******************************************************************
    ' * Serialization
    ' *******************************************************************

    Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
        ' Dimensions come back through GetSize because its setter passes sizes in the rectangle
        ' slots of Changed.
        Select Case e.SubHint
            Case ChangedDimensions
                Dimensions = e.GetSize(undo)
                Return
            Case ChangedStyle
                Style = CType(e.GetValue(undo), IndicatorSliderStyle)
                Return
        End Select
        MyBase.ChangeValue(e, undo)

    End Sub

    Protected Overrides Sub ComputePath(ByVal path As GraphicsPath)
        Dim p1 As PointF
        Dim p2 As PointF
        Dim p3 As PointF
        Dim p4 As PointF
        Dim p5 As PointF
        Dim p6 As PointF
        Dim currentScale As IGraduatedScale = Me.Scale
        ' Without a scale there is no geometry, so the path stays empty and the slider neither
        ' draws nor hit-tests.
        If currentScale Is Nothing Then Return
        Dim dims As SizeF = Me.Dimensions
        ' The value point and both scale ends; the line from minPoint to maxPoint gives the
        ' scale's direction.
        Dim valuePoint As PointF = currentScale.GetPointForValue(Me.Value)
        Dim minPoint As PointF = currentScale.GetPointForValue(currentScale.Minimum)
        Dim maxPoint As PointF = currentScale.GetPointForValue(currentScale.Maximum)
        Dim slope As Single
        Dim sideOffset As Single
        Select Case Me.Style
            Case IndicatorSliderStyle.Bar

                ' Vertical scale: an axis-aligned Width × Height rectangle centred on the value
                ' point. Example: the default 20 × 10 at (50, 40) spans (40, 35) to (60, 45).
                If maxPoint.X = minPoint.X Then
                    path.AddRectangle(New RectangleF(valuePoint.X - (dims.Width / 2), valuePoint.Y - (dims.Height / 2), dims.Width, dims.Height))
                    Return
                End If
                ' Horizontal scale: the same rectangle turned, with Height along X and Width along
                ' Y.
                If maxPoint.Y = minPoint.Y Then
                    path.AddRectangle(New RectangleF(valuePoint.X - (dims.Height / 2), valuePoint.Y - (dims.Width / 2), dims.Height, dims.Width))
                    Return
                End If
                ' Oblique scale: both axis-aligned cases returned above, so slope is finite and
                ' nonzero, as the divisions below require. heightOffset is the X part of moving
                ' Height/2 along the scale, and sideOffset is the X part of moving Width/2 across
                ' it. Example: slope 1 with 20 × 10 gives about 3.54 and 7.07.
                slope = (maxPoint.Y - minPoint.Y) / (maxPoint.X - minPoint.X)
                Dim heightOffset As Single = dims.Height / 2 / CSng(Math.Sqrt(CDbl(1 + slope * slope)))
                sideOffset = (dims.Width / 2) / CSng(Math.Sqrt(CDbl(1 + 1 / (slope * slope))))
                Dim center As New PointF(valuePoint.X + heightOffset, valuePoint.Y + (heightOffset * slope))
                p1 = New PointF(center.X + sideOffset, center.Y - (sideOffset / slope))
                p2 = New PointF(center.X - sideOffset, center.Y + (sideOffset / slope))
                center = New PointF(valuePoint.X - heightOffset, valuePoint.Y - (heightOffset * slope))
                p4 = New PointF(center.X + sideOffset, center.Y - (sideOffset / slope))
                p3 = New PointF(center.X - sideOffset, center.Y + (sideOffset / slope))
                path.AddLine(p1, p2)
                path.AddLine(p2, p3)
                path.AddLine(p3, p4)
                path.AddLine(p4, p1)
                path.CloseFigure()
                Return

            Case IndicatorSliderStyle.Triangles

                ' Each triangle is at most Width/2 long and at most Height long, and the rest of
                ' Width is the gap between the tips. Default 20 × 10: length 10, gap 0, so the
                ' tips meet at the value point. A 30 × 10 slider gives length 10 and gap 10.
                Dim triangleLength As Single = Math.Min(dims.Width / 2, dims.Height)
                Dim gap As Single = dims.Width - (triangleLength * 2)
                ' Vertical scale: p1 and p4 are the tips, gap/2 to the left and right of the value
                ' point. Each base spans Height vertically, triangleLength farther out.
                If maxPoint.X = minPoint.X Then
                    p1 = New PointF(valuePoint.X - (gap / 2), valuePoint.Y)
                    p2 = New PointF(p1.X - triangleLength, p1.Y + (dims.Height / 2))
                    p3 = New PointF(p2.X, p2.Y - dims.Height)
                    p4 = New PointF(valuePoint.X + (gap / 2), valuePoint.Y)
                    p5 = New PointF(p4.X + triangleLength, p4.Y + (dims.Height / 2))
                    p6 = New PointF(p5.X, p5.Y - dims.Height)
                    Exit Select
                End If
                ' Horizontal scale: the tips sit above and below the value point, and the bases,
                ' Height wide, run horizontally.
                If maxPoint.Y = minPoint.Y Then
                    p1 = New PointF(valuePoint.X, valuePoint.Y - (gap / 2))
                    p2 = New PointF(p1.X + (dims.Height / 2), p1.Y - triangleLength)
                    p3 = New PointF(p2.X - dims.Height, p2.Y)
                    p4 = New PointF(valuePoint.X, valuePoint.Y + (gap / 2))
                    p5 = New PointF(p4.X + (dims.Height / 2), p4.Y + triangleLength)
                    p6 = New PointF(p5.X - dims.Height, p5.Y)
                    Exit Select
                End If
                ' This slope belongs to the line across the scale, the negative reciprocal of the
                ' scale's own. It is finite and nonzero because both axis cases exited above. Tips
                ' and bases move along it, and sideOffset spreads each base along the scale.
                slope = -(maxPoint.X - minPoint.X) / (maxPoint.Y - minPoint.Y)
                Dim gapOffset As Single = gap / 2 / CSng(Math.Sqrt(CDbl(1 + slope * slope)))
                Dim triangleOffset As Single = triangleLength / CSng(Math.Sqrt(CDbl(1 + slope * slope)))
                sideOffset = (dims.Height / 2) / CSng(Math.Sqrt(CDbl(1 + 1 / (slope * slope))))
                p1 = New PointF(valuePoint.X + gapOffset, valuePoint.Y + (gapOffset * slope))
                p2 = New PointF(p1.X + triangleOffset + sideOffset, p1.Y + (triangleOffset * slope) - (sideOffset / slope))
                p3 = New PointF(p1.X + triangleOffset - sideOffset, p1.Y + (triangleOffset * slope) + (sideOffset / slope))
                p4 = New PointF(valuePoint.X - gapOffset, valuePoint.Y - (gapOffset * slope))
                p5 = New PointF(p4.X - triangleOffset + sideOffset, p4.Y - (triangleOffset * slope) - (sideOffset / slope))
                p6 = New PointF(p4.X - triangleOffset - sideOffset, p4.Y - (triangleOffset * slope) + (sideOffset / slope))
                Exit Select

            ' An unrecognised style leaves the path empty.
            Case Else
                Return
        End Select
        ' Both triangles go into one figure, joined by the p1 to p4 segment, which has zero length
        ' when gap is 0.
        path.AddLine(p1, p2)
        path.AddLine(p2, p3)
        path.AddLine(p3, p1)
        path.AddLine(p1, p4)
        path.AddLine(p4, p5)
        path.AddLine(p5, p6)
        path.AddLine(p6, p4)
        path.CloseFigure()
    End Sub

    Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
        ' A point counts only where the path's fill would cover it, not anywhere inside the
        ' bounds.
        Return Me.GetPath.IsVisible(p)
    End Function

    ' *******************************************************************
    ' * Properties
    ' *******************************************************************

    <Description("The drawn dimensions of the slider.")> _
    <Category("Appearance")> _
    Public Overridable Property Dimensions() As SizeF
        Get
            Return myDimensions
        End Get
        Set(ByVal value As SizeF)
            Dim old As SizeF = Me.myDimensions
            If old <> value Then
                ' The cached path is dropped so the next draw uses the new size. The sizes travel
                ' in Changed's rectangle slots through MakeRect.
                ResetPath()
                myDimensions = value
                Changed(ChangedDimensions, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
            End If
        End Set
    End Property

    <Category("Appearance")> _
    <DefaultValue(0)> _
    <Description("The style used to draw the IndicatorSlider.")> _
    Public Property Style() As IndicatorSliderStyle
        Get
            Return Me.myStyle
        End Get
        Set(ByVal value As IndicatorSliderStyle)
            Dim old As IndicatorSliderStyle = Me.myStyle
            If old <> value Then
                ' A new style changes the shape entirely, so the cached path is dropped as well.
                ResetPath()
                myStyle = value
                Changed(ChangedStyle, 0, old, NullRect, 0, value, NullRect)
            End If
        End Set
    End Property

End Class 'IndicatorSlider
#End Region

End Namespace

' Defines an abstract scale shape that maps the value range Minimum to Maximum onto geometry
' supplied by a subclass through GetPointForValue, GetTickEnds, GetLabelCenter and ComputePath.
' Property setters store the new value, call ResetPath when geometry is affected, and record the
' change so ChangeValue can replay it for undo and redo. Rebuilding the path through MakePath
' builds the outline and then ComputeTicks fills the cached tick paths, label strings, label
' points and overhang margins. Paint draws from those caches, or draws a single major tick when
' the ticks are too dense. PaintLabel records the largest label size, which ExpandPaintBounds
' later adds to the paint area.
#Region "Depends"
Imports System.Collections
Imports System.Drawing
Imports System.Drawing.Drawing2D
#End Region

Namespace GoWeb.Instruments

   <Serializable()> _
   Public MustInherit Class GraduatedScale
      Inherits GoShape
      Implements IGraduatedScale

#Region "constructor"
      Protected Sub New()
         Dim instruments As GoInstruments = New GoInstruments
         ' Scale shapes cannot be selected by the user.
         Me.Selectable = False
      End Sub
#End Region


      ' constants
      Public Const ChangedLabelDistance As Integer = 13012
      ''' <summary>
      ''' These sub-hint ids are passed to Changed by the property setters and matched again in
      ''' ChangeValue, so each id must stay unique and paired with its own property.
      ''' </summary>
      Public Const ChangedLabelFormat As Integer = 13014
      Public Const ChangedLabelFrequency As Integer = 13011

      Public Const ChangedLabelStyle As Integer = 13010
      Public Const ChangedLabelTemplate As Integer = 13013
      Public Const ChangedMaximum As Integer = 13001
      Public Const ChangedMinimum As Integer = 13002
      Public Const ChangedPenWidth As Integer = 13018
      Public Const ChangedTickBase As Integer = 13006
      Public Const ChangedTickColor As Integer = 13008
      Public Const ChangedTickLabels As Integer = 13009
      Public Const ChangedTickLengthLeft As Integer = 13003
      Public Const ChangedTickLengthRight As Integer = 13004
      Public Const ChangedTickMajorFrequency As Integer = 13007
      Public Const ChangedTickMajorLengthRatio As Integer = 13015
      Public Const ChangedTickMajorWidth As Integer = 13016
      Public Const ChangedTickUnit As Integer = 13005
      Public Const ChangedTickWidth As Integer = 13017
      ''' <summary>
      ''' The four paint margins (left, top, right, bottom) are how far ticks and label centers
      ''' reach beyond Bounds, as measured by ComputeTicks; they are zero or greater.
      ''' </summary>
      Private myBottomPaint As Single
      Private myLabelDistance As Single = 10
      Private myLabelFormat As String = "G" 'G=general format is one of the standard numeric formats
      Private myLabelFrequency As Integer = 1
      ''' <summary>
      ''' The tick paths and label lists are caches rebuilt by ComputeTicks. They are not
      ''' serialized, so after deserialization they stay empty until the path is rebuilt.
      ''' </summary>
      <NonSerialized()> Private myLabelPoints As ArrayList
      <NonSerialized()> Private myLabelStrings As ArrayList
      Private myLabelStyle As GraduatedScaleLabelStyle
      Private myLabelTemplate As GoText = New GoText
      Private myLeftPaint As Single
      <NonSerialized()> Private myMajorTicks As GraphicsPath
      Private myMax As Double = 100
      ''' <summary>
      ''' The largest label height and width seen by PaintLabel. They only ever grow and are used by
      ''' ExpandPaintBounds.
      ''' </summary>
      Private myMaxLabelHeight As Single
      Private myMaxLabelWidth As Single
      Private myMin As Double

      <NonSerialized()> Private myMinorTicks As GraphicsPath

      Private myRightPaint As Single
      Private myTickBase As Double
      Private myTickColor As Color = Color.Black
      Private myTickLabels As Boolean = True
      Private myTickLengthLeft As Single = 5
      Private myTickLengthRight As Single = 5
      Private myTickMajorFrequency As Integer = 10
      Private myTickMajorLengthRatio As Single = 2

      Private myTickMajorWidth As Single = 2
      Private myTickUnit As Double = 1
      Private myTickWidth As Single
      Private myTopPaint As Single
#Region "overrides Changed"
      ''' <summary>
      ''' Replays a recorded change for undo or redo by calling the matching property setter with
      ''' the old or new value. Float values are read back with GetFloat because the setters packed
      ''' them into a rectangle through MakeRect. Sub-hints that are not handled here go to the base
      ''' class.
      ''' </summary>
      Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
         If e.SubHint = ChangedMaximum Then
            Me.Maximum = CDbl(e.GetValue(undo))
            Return
         End If
         If e.SubHint = ChangedMinimum Then
            Me.Minimum = CDbl(e.GetValue(undo))
            Return
         End If
         If e.SubHint = ChangedTickLengthLeft Then
            Me.TickLengthLeft = e.GetFloat(undo)
            Return
         End If
         If e.SubHint = ChangedTickLengthRight Then
            Me.TickLengthRight = e.GetFloat(undo)
            Return
         End If
         If e.SubHint = ChangedTickUnit Then
            Me.TickUnit = CDbl(e.GetValue(undo))
            Return
         End If
         If e.SubHint = ChangedTickBase Then
            Me.TickBase = CDbl(e.GetValue(undo))
            Return
         End If
         If e.SubHint = ChangedTickMajorFrequency Then
            Me.TickMajorFrequency = e.GetInt(undo)
            Return
         End If
         If e.SubHint = ChangedTickColor Then
            Me.TickColor = CType(e.GetValue(undo), Color)
            Return
         End If
         If e.SubHint = ChangedTickLabels Then
            Me.TickLabels = CBool(e.GetValue(undo))
            Return
         End If
         If e.SubHint = ChangedLabelStyle Then
            Me.LabelStyle = CType(e.GetValue(undo), GraduatedScaleLabelStyle)
            Return
         End If
         If e.SubHint = ChangedLabelFrequency Then
            Me.LabelFrequency = e.GetInt(undo)
            Return
         End If
         If e.SubHint = ChangedLabelDistance Then
            Me.LabelDistance = e.GetFloat(undo)
            Return
         End If
         If e.SubHint = ChangedLabelTemplate Then
            Me.LabelTemplate = CType(e.GetValue(undo), GoText)
            Return
         End If
         If e.SubHint = ChangedLabelFormat Then
            Me.LabelFormat = CType(e.GetValue(undo), String)
            Return
         End If
         If e.SubHint = ChangedTickMajorLengthRatio Then
            Me.TickMajorLengthRatio = e.GetFloat(undo)
            Return
         End If
         If e.SubHint = ChangedTickMajorWidth Then
            Me.TickMajorWidth = e.GetFloat(undo)
            Return
         End If
         If e.SubHint = ChangedTickWidth Then
            Me.TickWidth = e.GetFloat(undo)
            Return
         End If
         If e.SubHint = ChangedPenWidth Then
            Me.PenWidth = e.GetFloat(undo)
            Return
         End If

         ' For this sub-hint the cached path, and with it the tick caches, is reset before the
         ' base class applies the change.
         If e.SubHint = 1001 Then
            'reset path
            Me.ResetPath()
            MyBase.ChangeValue(e, undo)
            Return
         End If
         MyBase.ChangeValue(e, undo)
      End Sub
#End Region

#Region "overrides Render"
      ''' <summary>
      ''' Rebuilds the minor and major tick paths, the label strings and label centers, and the
      ''' paint margins. The old paths are disposed first, which is why copies must never share
      ''' them. When Range is zero or less, or the scale is too short for one pixel per major
      ''' interval, the caches are left empty. Example: Range 100, TickUnit 1, TickMajorFrequency 10
      ''' gives the test Length &gt; 10.
      ''' </summary>
      Friend Sub ComputeTicks()
         If myMinorTicks IsNot Nothing Then
            myMinorTicks.Dispose()
         End If
         If myMajorTicks IsNot Nothing Then
            myMajorTicks.Dispose()
         End If
         myMinorTicks = New GraphicsPath
         myMajorTicks = New GraphicsPath
         ' reformat labels
         myLabelStrings = New ArrayList
         myLabelPoints = New ArrayList
         Dim inited As Boolean = False
         Dim unit As Double = Me.TickUnit
         Dim baseValue As Double = Me.TickBase
         Dim scaleLength As Single = Me.Length
         Dim majorFrequency As Integer = Me.TickMajorFrequency
         If Me.Range > 0 AndAlso scaleLength > Me.Range / (majorFrequency * unit) Then
            ' draw small ticks if lager than 2 pixels
            Dim drawSmallTicks As Boolean = (scaleLength / 2 > (Me.Range / unit))
            Dim labelLeft As Boolean = True
            If Me.LabelStyle = GraduatedScaleLabelStyle.Right OrElse Me.LabelStyle = GraduatedScaleLabelStyle.AlternateStartRight Then
               labelLeft = False
            End If
            ' The ticks counter drives a modular count. It is reset to -1 at each major tick and a
            ' major tick falls every majorFrequency steps. The label counter starts at labels, so
            ' the first major tick gets a label. After that, every LabelFrequency-th major tick
            ' gets one.
            Dim ticks As Integer = majorFrequency, labels As Integer = Me.LabelFrequency, labelCounter As Integer = labels, delta As Double = unit * majorFrequency

            ' Moves baseValue by whole major intervals into the range from Minimum to Minimum plus
            ' delta. Example: TickBase 0, Minimum 23 and delta 10 give i = 2 + 1 = 3, so baseValue
            ' becomes 30. TickBase 57 with Minimum 0 gives i = 5, so baseValue becomes 7.
            If baseValue < Me.Minimum Then
               Dim i As Integer = CInt(Fix((Me.Minimum - baseValue) / delta)) + 1
               baseValue += i * delta
            ElseIf baseValue > Me.Minimum + delta Then
               Dim i As Integer = CInt(Fix((baseValue - Me.Minimum) / delta))
               baseValue -= i * delta
            End If
            ' Steps back by whole units to the first tick at or just above Minimum, and sets ticks
            ' so a major tick still lands on the aligned value. Example: baseValue 30, Minimum 23,
            ' unit 1 gives r = 7, baseValue 23 and ticks 2, so the count reaches 9 at value 30.
            ' When r is majorFrequency or more, ticks goes below zero, so the first tick is made
            ' major.
            If baseValue > Me.Minimum + unit Then
               Dim r As Integer = CInt(Fix((baseValue - Me.Minimum) / unit))
               baseValue -= r * unit
               ticks = majorFrequency - 1 - r
               If ticks < 0 Then ' draw first major tick
                  ticks = majorFrequency
               End If
            End If
            ' lb starts at the point for Minimum, so the bounding box includes that point even
            ' before any label is placed.
            Dim v1 As PointF = Me.GetPointForValue(Me.Minimum)
            Dim p1 As PointF = v1, p2 As PointF = v1, lb As PointF = v1
            Dim minX As Single = 0.0F, minY As Single = 0.0F, maxX As Single = 0.0F, maxY As Single = 0.0F
            ' Walks every tick value from the aligned start up to Maximum, adding unit each step.
            ' TickUnit is kept above zero by its setter, so the loop always advances.
            While baseValue <= Me.Maximum
               If ticks >= majorFrequency - 1 Then ' major tick
                  ticks = -1
                  Me.GetTickEnds(baseValue, True, p1, p2)
                  myMajorTicks.AddLine(p1, p2)
                  myMajorTicks.StartFigure()

                  ' label
                  If Me.TickLabels AndAlso labelCounter >= labels - 1 Then
                     labelCounter = -1
                     Dim s As String = Me.GetLabelString(baseValue)
                     lb = Me.GetLabelCenter(baseValue, labelLeft)
                     myLabelStrings.Add(s)
                     myLabelPoints.Add(lb)
                     ' The alternating styles switch the label side after each label that is
                     ' placed.
                     If Me.LabelStyle = GraduatedScaleLabelStyle.AlternateStartLeft OrElse Me.LabelStyle = GraduatedScaleLabelStyle.AlternateStartRight Then
                        labelLeft = Not labelLeft
                     End If
                  End If
                  labelCounter += 1
               Else
                  If drawSmallTicks Then
                     Me.GetTickEnds(baseValue, False, p1, p2)
                     myMinorTicks.AddLine(p1, p2)
                     myMinorTicks.StartFigure()
                  End If
               End If

               ' Extends a box that holds both tick ends and the latest label center. The first
               ' pass seeds it and later passes widen it.
               If Not inited Then
                  inited = True
                  minX = Math.Min(lb.X, Math.Min(p1.X, p2.X))
                  minY = Math.Min(lb.Y, Math.Min(p1.Y, p2.Y))
                  maxX = Math.Max(lb.X, Math.Max(p1.X, p2.X))
                  maxY = Math.Max(lb.Y, Math.Max(p1.Y, p2.Y))
               Else
                  minX = Math.Min(minX, Math.Min(lb.X, Math.Min(p1.X, p2.X)))
                  minY = Math.Min(minY, Math.Min(lb.Y, Math.Min(p1.Y, p2.Y)))
                  maxX = Math.Max(maxX, Math.Max(lb.X, Math.Max(p1.X, p2.X)))
                  maxY = Math.Max(maxY, Math.Max(lb.Y, Math.Max(p1.Y, p2.Y)))
               End If
               baseValue += unit
               ticks = ticks + 1
            End While
            ' The overhang is measured against Bounds and clamped at zero. ExpandPaintBounds uses
            ' it so that ticks and label centers outside the shape are repainted.
            If inited Then
               Dim r As RectangleF = Me.Bounds
               myLeftPaint = Math.Max(0, CType(r.X - minX, Single))
               myTopPaint = Math.Max(0, CType(r.Y - minY, Single))
               myRightPaint = Math.Max(0, CType(maxX - (r.X + r.Width), Single))
               myBottomPaint = Math.Max(0, CType(maxY - (r.Y + r.Height), Single))
            End If
         End If
      End Sub
#End Region

      ''' <summary>
      ''' Gives the copy its own label template, because PaintLabel changes the template's Text and
      ''' Center. It also clears the cached tick paths and label lists, so the copy builds its own,
      ''' and ComputeTicks on one shape cannot dispose paths the other is still using.
      ''' </summary>
      Public Overrides Function CopyObject(ByVal env As GoCopyDictionary) As GoObject
         Dim copy As GraduatedScale = CType(MyBase.CopyObject(env), GraduatedScale)
         copy.myLabelTemplate = CType(myLabelTemplate.CopyObject(env), GoText)
         copy.myMinorTicks = Nothing
         copy.myMajorTicks = Nothing
         copy.myLabelStrings = Nothing
         copy.myLabelPoints = Nothing
         Return copy
      End Function

      ''' <summary>
      ''' Grows the base paint bounds by the tick overhang plus half of the largest label seen so
      ''' far, plus one, on each side. Example: left overhang 4 and largest label width 30 give w =
      ''' 16, so X moves left by 20. Label sizes are only known after a paint, so the first bounds
      ''' may leave out labels.
      ''' </summary>
      Public Overrides Function ExpandPaintBounds(ByVal rect As RectangleF, ByVal view As GoView) As RectangleF
         Dim r As RectangleF = MyBase.ExpandPaintBounds(rect, view)
         Dim w As Single = 0, h As Single = 0
         If Me.TickLabels Then
            w = (myMaxLabelWidth / 2) + 1
            h = (myMaxLabelHeight / 2) + 1
         End If
         r.X -= myLeftPaint + w
         r.Y -= myTopPaint + h
         r.Width += myLeftPaint + myRightPaint + (w * 2)
         r.Height += myTopPaint + myBottomPaint + (h * 2)
         Return r
      End Function

      ''' <summary>
      ''' Formats a tick value with LabelFormat as a standard or custom numeric format string.
      ''' Example: format "G" turns 12.5 into "12.5".
      ''' </summary>
      Public Overridable Function GetLabelString(ByVal val As Double) As String
         Dim lf As String = Me.LabelFormat
         Return val.ToString(lf)
      End Function

      ''' <summary>
      ''' Grows the rectangle by w on the left and right and by h on the top and bottom, changing
      ''' the caller's variable in place.
      ''' </summary>
      Friend Shared Sub InflateRect(ByRef a As RectangleF, ByVal w As Single, ByVal h As Single)
         a.X -= w
         a.Width += w * 2
         a.Y -= h
         a.Height += h * 2
      End Sub

      ''' <summary>
      ''' Returns the outline path first, then the major and minor tick paths. The tick paths come
      ''' from the fields only after MakePath has filled them.
      ''' </summary>
      Public Overridable Function MakeAllGraphicsPaths() As IEnumerable
         Dim paths As ArrayList = New ArrayList
         paths.Add(Me.MakePath())
         paths.Add(myMajorTicks)
         paths.Add(myMinorTicks)
         Return paths
      End Function

      ''' <summary>
      ''' Building the outline also recomputes the ticks. Any path rebuild after ResetPath therefore
      ''' refreshes the tick and label caches that Paint reads.
      ''' </summary>
      Public Overrides Function MakePath() As GraphicsPath
         Dim path As GraphicsPath = New GraphicsPath
         Me.ComputePath(path)
         Me.ComputeTicks()
         Return path
      End Function

      ''' <summary>
      ''' Draws the outline with the shape's pen and brush, then the ticks and labels from the
      ''' caches. The minor tick width and major tick width each get their own short-lived pen,
      ''' which is disposed right after drawing.
      ''' </summary>
      Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
         Dim path As GraphicsPath = Me.GetPath()
         DrawPath(g, view, Me.Pen, Me.Brush, path)
         Dim scaledLength As Single = Me.Length * view.DocScale
         ' This is the same density test as in ComputeTicks, applied to the length scaled by
         ' DocScale and to the unscaled length that ComputeTicks used.
         ' Zooming out can therefore fall back to drawing a single tick even though the full tick
         ' set was computed.
         Dim drawMinorTicks As Boolean = Me.Range > 0 AndAlso scaledLength > CSng(Me.Range / (Me.TickMajorFrequency * Me.TickUnit)) AndAlso Me.Length > Me.Range / (Me.TickMajorFrequency * Me.TickUnit)
         Dim drawSmallTicks As Boolean = drawMinorTicks AndAlso scaledLength / 2 > CSng(Me.Range / Me.TickUnit)
         If drawMinorTicks Then
            If drawSmallTicks Then
               Dim smallPen As Pen = New Pen(Me.TickColor, Me.TickWidth)
               DrawPath(g, view, smallPen, Nothing, myMinorTicks)
               smallPen.Dispose()
            End If
            Dim bigPen As Pen = New Pen(Me.TickColor, Me.TickMajorWidth)
            DrawPath(g, view, bigPen, Nothing, myMajorTicks)
            bigPen.Dispose()

            ' Labels are drawn from the lists ComputeTicks filled, so this loop depends on the
            ' path having been rebuilt first.
            For i As Integer = 0 To myLabelStrings.Count - 1
               Dim s As String = CType(myLabelStrings(i), String)
               Dim p As PointF = CType(myLabelPoints(i), PointF)
               Me.PaintLabel(g, view, p, s)
            Next
            Return
         End If
         ' draw just the min, max, and whatever ticks correspond to them

         ' Draw ticks
         Dim p1 As PointF, p2 As PointF
         ' Fallback for a dense scale: unit becomes one major interval and baseValue is moved to
         ' the first aligned major value at or above Minimum. Example: TickBase 0, Minimum 23 and
         ' interval 10 give n = 2, so baseValue becomes 30. Only that one tick and its label are
         ' drawn.
         Dim unit As Double = Me.TickUnit
         Dim baseValue As Double = Me.TickBase
         Dim majorFrequency As Integer = Me.TickMajorFrequency
         unit = unit * majorFrequency
         If baseValue < Me.Minimum Then
            Dim n As Integer = CInt(Fix((Me.Minimum - baseValue) / unit))
            baseValue += (n + 1) * unit
         ElseIf baseValue > Me.Minimum + unit Then
            Dim n As Integer = CInt(Fix((baseValue - Me.Minimum) / unit))
            baseValue -= n * unit
         End If
         Me.GetTickEnds(baseValue, True, p1, p2)
         Dim boldPen As Pen = New Pen(Me.TickColor, Me.TickMajorWidth)
         DrawLine(g, view, boldPen, p1.X, p1.Y, p2.X, p2.Y)
         boldPen.Dispose()

         ' draw labels
         If Me.TickLabels Then
            ' The single label takes its side from LabelStyle. Alternating styles start on their
            ' first side here.
            Dim labelLeft As Boolean = True
            If Me.LabelStyle = GraduatedScaleLabelStyle.Right OrElse Me.LabelStyle = GraduatedScaleLabelStyle.AlternateStartRight Then
               labelLeft = False
            End If
            Dim s As String = Me.GetLabelString(baseValue)
            Dim p As PointF = Me.GetLabelCenter(baseValue, labelLeft)
            Me.PaintLabel(g, view, p, s)
         End If
      End Sub

      ''' <summary>
      ''' Reuses the shared LabelTemplate for every label by setting its Text and Center before
      ''' painting. The template therefore keeps the last label's text and position. Its measured
      ''' size only ever raises the maximums that ExpandPaintBounds uses.
      ''' </summary>
      Public Overridable Sub PaintLabel(ByVal g As Graphics, ByVal view As GoView, ByVal p As PointF, ByVal text As String)
         Dim label As GoText = Me.LabelTemplate
         label.Text = text
         If label.Height > myMaxLabelHeight Then
            myMaxLabelHeight = label.Height
         End If
         If label.Width > myMaxLabelWidth Then
            myMaxLabelWidth = label.Width
         End If
         label.Center = p
         label.Paint(g, view)
      End Sub

      Public Overrides Property Bounds() As RectangleF
         Get
            Return MyBase.Bounds
         End Get
         Set(ByVal value As RectangleF)
            ' Setting the same bounds does nothing, so an unchanged value does not force a path
            ' and tick rebuild. A real change resets the path before the base class stores the new
            ' bounds.
            If MyBase.Bounds = value Then
               Return
            End If
            Me.ResetPath()
            MyBase.Bounds = value
         End Set
      End Property

#Region "properties"
      <System.ComponentModel.Description("The distance at which labels are centered away from the tick mark."), System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(10)> _
      Public Overridable Property LabelDistance() As Single
         Get
            Return myLabelDistance
         End Get
         Set(ByVal value As Single)
            ' Float settings are recorded as rectangles built with MakeRect, and ChangeValue reads
            ' them back with GetFloat. Other setters pass old and new values as objects or
            ' integers.
            Dim oldValue As Single = myLabelDistance
            If oldValue <> value Then
               myLabelDistance = value
               Me.ResetPath()
               Me.Changed(ChangedLabelDistance, 0, Nothing, GoObject.MakeRect(oldValue), 0, Nothing, GoObject.MakeRect(value))
            End If
         End Set
      End Property

      <System.ComponentModel.Description("The format string used to format label values."), System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue("G")> _
      Public Overridable Property LabelFormat() As String
         Get
            Return myLabelFormat
         End Get
         Set(ByVal value As String)
            Dim oldValue As String = myLabelFormat
            If Not String.Equals(oldValue, value) Then
               myLabelFormat = value
               Me.ResetPath()
               Me.Changed(ChangedLabelFormat, 0, oldValue, GoObject.NullRect, 0, value, GoObject.NullRect)
            End If
         End Set
      End Property

      <System.ComponentModel.DefaultValue(1), System.ComponentModel.Description("The difference in represented value between two consecutive labeled tick marks."), System.ComponentModel.Category("Appearance")> _
      Public Overridable Property LabelFrequency() As Integer
         Get
            Return myLabelFrequency
         End Get
         Set(ByVal value As Integer)
            Dim oldValue As Integer = myLabelFrequency
            ' Negative frequencies are ignored. A frequency of 0 or 1 labels every major tick,
            ' because the label counter check is then always true.
            If oldValue <> value AndAlso value >= 0 Then
               myLabelFrequency = value
               Me.ResetPath()
               Me.Changed(ChangedLabelFrequency, oldValue, Nothing, GoObject.NullRect, value, Nothing, GoObject.NullRect)
            End If
         End Set
      End Property

      <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("Determines the layout style with which the tick labels."), System.ComponentModel.DefaultValue(0)> _
      Public Overridable Property LabelStyle() As GraduatedScaleLabelStyle
         Get
            Return myLabelStyle
         End Get
         Set(ByVal value As GraduatedScaleLabelStyle)
            Dim oldValue As GraduatedScaleLabelStyle = myLabelStyle
            If oldValue <> value Then
               myLabelStyle = value
               Me.ResetPath()
               Me.Changed(ChangedLabelStyle, 0, oldValue, GoObject.NullRect, 0, value, GoObject.NullRect)
            End If
         End Set
      End Property

      <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("An instance of a GoText that contains the text properties used when drawing labels.")> _
      Public Overridable Property LabelTemplate() As GoText
         Get
            Return myLabelTemplate
         End Get
         Set(ByVal value As GoText)
            Dim oldValue As GoText = myLabelTemplate
            ' Null is rejected, as is a text that already has a parent or a layer. The template
            ' must be a standalone object owned by this scale.
            If oldValue IsNot value AndAlso value IsNot Nothing AndAlso value.Parent Is Nothing AndAlso value.Layer Is Nothing Then
               myLabelTemplate = value
               Me.ResetPath()
               Me.Changed(ChangedLabelTemplate, 0, oldValue, GoObject.NullRect, 0, value, GoObject.NullRect)
            End If
         End Set
      End Property

      ''' <summary>
      ''' The straight-line distance between the points for Minimum and Maximum, not the length
      ''' along a curved path. Example: endpoints (0,0) and (3,4) give 5. The result is at least
      ''' 0.1, so the density tests never work with a zero length.
      ''' </summary>
      Public Overridable ReadOnly Property Length() As Single
         Get
            Dim p1 As PointF = Me.GetPointForValue(Me.Minimum)
            Dim p2 As PointF = Me.GetPointForValue(Me.Maximum)
            Dim d As Single = CType(Math.Sqrt((p1.X - p2.X) * (p1.X - p2.X) + (p1.Y - p2.Y) * (p1.Y - p2.Y)), Single)
            If d < 0.1F Then
               Return 0.1F
            End If
            Return d
         End Get
      End Property
#End Region

#Region "properties - IGraduatedScale"
      <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The maximum value represented on the scale."), System.ComponentModel.DefaultValue(CType(100, Double))> _
      Public Overridable Property Maximum() As Double Implements IGraduatedScale.Maximum
         Get
            Return myMax
         End Get
         Set(ByVal value As Double)
            Dim oldValue As Double = myMax
            If oldValue <> value Then
               myMax = value
               Me.ResetPath()
               Me.Changed(ChangedMaximum, 0, oldValue, GoObject.NullRect, 0, value, GoObject.NullRect)
            End If
         End Set
      End Property

      <System.ComponentModel.Description("The minimum value represented on the scale."), System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(CType(0, Double))> _
      Public Overridable Property Minimum() As Double Implements IGraduatedScale.Minimum
         Get
            Return myMin
         End Get
         Set(ByVal value As Double)
            Dim oldvalue As Double = myMin
            If oldvalue <> value Then
               myMin = value
               Me.ResetPath()
               Me.Changed(ChangedMinimum, 0, oldvalue, GoObject.NullRect, 0, value, GoObject.NullRect)
            End If
         End Set
      End Property

      <System.ComponentModel.Description("[Only supported in GoInstruments Pocket]")> _
      Public Overridable Property PenWidth() As Single Implements IGraduatedScale.PenWidth
         Get
            ' Reads the width of the current pen without a view. The setter clones the pen and
            ' changes only the copy, so the old Pen object is never changed. This setter raises no
            ' ChangedPenWidth notification itself.
            Return GoShape.GetPenWidth(Me.Pen, CType(Nothing, GoView))
         End Get
         Set(ByVal value As Single)
            Dim currentPen As Pen = Me.Pen
            Dim oldValue As Single = GoShape.GetPenWidth(currentPen, CType(Nothing, GoView))
            If oldValue <> value AndAlso currentPen IsNot Nothing Then
               Dim newpen As Pen = CType(currentPen.Clone(), Pen)
               newpen.Width = value
               Me.Pen = newpen
            End If
         End Set
      End Property

      ''' <summary>
      ''' Can be zero or negative when Minimum is not below Maximum. In that case ComputeTicks and
      ''' the full tick drawing in Paint do nothing.
      ''' </summary>
      Public Overridable ReadOnly Property Range() As Double Implements IGraduatedScale.Range
         Get
            Return Me.Maximum - Me.Minimum
         End Get
      End Property

      <System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(CType(0, Double)), System.ComponentModel.Description("Used as a base value in the modular function that determines when to draw tick marks.")> _
      Public Overridable Property TickBase() As Double
         Get
            Return myTickBase
         End Get
         Set(ByVal value As Double)
            Dim oldValue As Double = myTickBase
            If oldValue <> value Then
               myTickBase = value
               Me.ResetPath()
               Me.Changed(ChangedTickBase, 0, oldValue, GoObject.NullRect, 0, value, GoObject.NullRect)
            End If
         End Set
      End Property
      <System.ComponentModel.Description("The color used to draw tick marks."), System.ComponentModel.Category("Appearance")> _
      Public Overridable Property TickColor() As Color
         Get
            Return myTickColor
         End Get
         Set(ByVal value As Color)
            Dim oldValue As Color = myTickColor
            ' Color only affects the pens made in Paint, so no path reset is needed.
            If oldValue <> value Then
               myTickColor = value
               Me.Changed(ChangedTickColor, 0, oldValue, GoObject.NullRect, 0, value, GoObject.NullRect)
            End If
         End Set
      End Property

      <System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(True), System.ComponentModel.Description("Determines whether tick labels are drawn.")> _
      Public Overridable Property TickLabels() As Boolean
         Get
            Return myTickLabels
         End Get
         Set(ByVal value As Boolean)
            Dim oldValue As Boolean = myTickLabels
            If oldValue <> value Then
               myTickLabels = value
               Me.ResetPath()
               Me.Changed(ChangedTickLabels, 0, oldValue, GoObject.NullRect, 0, value, GoObject.NullRect)
            End If
         End Set
      End Property

      <System.ComponentModel.DefaultValue(CType(5, Single)), System.ComponentModel.Description("The length that each minor tick is drawn to the left of the scale's path."), System.ComponentModel.Category("Appearance")> _
      Public Overridable Property TickLengthLeft() As Single Implements IGraduatedScale.TickLengthLeft
         Get
            Return myTickLengthLeft
         End Get
         Set(ByVal value As Single)
            Dim oldValue As Single = myTickLengthLeft
            If oldValue <> value Then
               myTickLengthLeft = value
               Me.ResetPath()
               Me.Changed(ChangedTickLengthLeft, 0, Nothing, GoObject.MakeRect(oldValue), 0, Nothing, GoObject.MakeRect(value))
            End If
         End Set
      End Property

      <System.ComponentModel.Description("The length that each minor tick is drawn to the right of the scale's path."), System.ComponentModel.DefaultValue(CType(5, Single)), System.ComponentModel.Category("Appearance")> _
      Public Overridable Property TickLengthRight() As Single Implements IGraduatedScale.TickLengthRight
         Get
            Return myTickLengthRight
         End Get
         Set(ByVal value As Single)
            Dim oldValue As Single = myTickLengthRight
            If oldValue <> value Then
               myTickLengthRight = value
               Me.ResetPath()
               Me.Changed(ChangedTickLengthRight, 0, Nothing, GoObject.MakeRect(oldValue), 0, Nothing, GoObject.MakeRect(value))
            End If
         End Set
      End Property

      <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The frequency at which tick marks are drawn longer."), System.ComponentModel.DefaultValue(10)> _
      Public Overridable Property TickMajorFrequency() As Integer
         Get
            Return myTickMajorFrequency
         End Get
         Set(ByVal value As Integer)
            Dim oldValue As Integer = myTickMajorFrequency
            ' Values below 1 are ignored. A frequency of at least 1 keeps the density divisor
            ' above zero and makes the modular major-tick count work.
            If oldValue <> value AndAlso value >= 1 Then
               myTickMajorFrequency = value
               Me.ResetPath()
               Me.Changed(ChangedTickMajorFrequency, oldValue, Nothing, GoObject.NullRect, value, Nothing, GoObject.NullRect)
            End If
         End Set
      End Property
      <System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(CType(2, Single)), System.ComponentModel.Description("How much longer a major tick is compared to a minor one.")> _
      Public Overridable Property TickMajorLengthRatio() As Single
         Get
            Return myTickMajorLengthRatio
         End Get
         Set(ByVal value As Single)
            Dim oldValue As Single = myTickMajorLengthRatio
            If oldValue <> value Then
               myTickMajorLengthRatio = value
               Me.ResetPath()
               Me.Changed(ChangedTickMajorLengthRatio, 0, Nothing, GoObject.MakeRect(oldValue), 0, Nothing, GoObject.MakeRect(value))
            End If
         End Set
      End Property
      <System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(CType(2, Single)), System.ComponentModel.Description("Width of a major tick.")> _
      Public Overridable Property TickMajorWidth() As Single
         Get
            Return myTickMajorWidth
         End Get
         Set(ByVal value As Single)
            Dim oldValue As Single = myTickMajorWidth
            ' Negative widths are ignored. The width only affects the pen in Paint, so the path is
            ' not reset.
            If oldValue <> value AndAlso value >= 0 Then
               myTickMajorWidth = value
               Me.Changed(ChangedTickMajorWidth, 0, Nothing, GoObject.MakeRect(oldValue), 0, Nothing, GoObject.MakeRect(value))
            End If
         End Set
      End Property
      <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The difference in represented value between two consecutive tick marks."), System.ComponentModel.DefaultValue(CType(1, Double))> _
      Public Overridable Property TickUnit() As Double
         Get
            Return myTickUnit
         End Get
         Set(ByVal value As Double)
            Dim oldValue As Double = myTickUnit
            ' Only positive units are accepted. ComputeTicks adds unit on each loop step and
            ' divides by it, so zero or negative would stall the loop or break the alignment.
            If oldValue <> value AndAlso value > 0 Then
               myTickUnit = value
               Me.ResetPath()
               Me.Changed(ChangedTickUnit, 0, oldValue, GoObject.NullRect, 0, value, GoObject.NullRect)
            End If
         End Set
      End Property

      <System.ComponentModel.Description("Width of a minor tick."), System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(CType(0, Single))> _
      Public Overridable Property TickWidth() As Single Implements IGraduatedScale.TickWidth
         Get
            Return myTickWidth
         End Get
         Set(ByVal value As Single)
            Dim oldValue As Single = myTickWidth
            ' Negative widths are ignored. The width only affects the minor tick pen, so the path
            ' is not reset.
            If oldValue <> value AndAlso value >= 0 Then
               myTickWidth = value
               Me.Changed(ChangedTickWidth, 0, Nothing, GoObject.MakeRect(oldValue), 0, Nothing, GoObject.MakeRect(value))
            End If
         End Set
      End Property
#End Region

#Region "public methods"
      ''' <summary>
      ''' Subclasses supply the geometry: the tick end points for a value, the outline path, label
      ''' centers on either side, and conversions between values and points. Every cached path and
      ''' the Length property come from these methods.
      ''' </summary>
      Public MustOverride Sub GetTickEnds(ByVal v As Double, ByVal isMajor As Boolean, ByRef p1 As PointF, ByRef p2 As PointF) Implements IGraduatedScale.GetTickEnds
      Protected MustOverride Sub ComputePath(ByVal path As GraphicsPath)
      Public MustOverride Function GetLabelCenter(ByVal val As Double, ByVal drawLeft As Boolean) As PointF
      Public MustOverride Function GetPointForValue(ByVal val As Double) As PointF Implements IGraduatedScale.GetPointForValue
      Public MustOverride Function GetValueAtPoint(ByVal p As PointF) As Double Implements IGraduatedScale.GetValueAtPoint
      Public MustOverride Function IntersectionWithLine(ByVal p1 As PointF, ByVal p2 As PointF, ByRef val As Double) As Boolean Implements IGraduatedScale.IntersectionWithLine
#End Region


   End Class

End Namespace

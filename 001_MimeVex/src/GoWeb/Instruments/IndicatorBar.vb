' Draws gauge indicators as filled bars along a graduated scale, plus an elliptical subclass that
' fills a ring segment instead. The bar keeps an ordered list of phases, and Paint draws each one
' clipped at the current Value. GetPhasePath builds the shape for a value range and is shared by
' ComputePath and PaintPhase. Each property setter and phase-list edit records a Changed event
' with a subhint, and ChangeValue replays those hints for undo and redo. Hit testing checks only a
' short segment across the bar at the value end.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D


Namespace GoWeb.Instruments
	<Serializable()> _
	Public Class IndicatorBar
		Inherits Indicator

#Region " Members "
		''' <summary>
		''' Tolerance for ContainsPoint; it is compared against squared distances, so it is squared
		''' there.
		''' </summary>
		Private Const LINE_FUZZ As Single = 3

		''' <summary>
		''' Created on the first InsertPhase; while Nothing, PhaseCount reports 0.
		''' </summary>
		Private myPhases As ArrayList
		''' <summary>
		''' GetPhasePath and ContainsPoint shift every bar point by exactly this vector.
		''' </summary>
		Private myStartOffset As SizeF = New SizeF(0F, 0F) ' an offset from the Scale's Minimum
		Private myThickness As Single = 10

#End Region

#Region " Properties "
		Public ReadOnly Property PhaseCount() As Integer
			Get
				If (myPhases Is Nothing) Then
					Return 0
				Else
					Return myPhases.Count
				End If
			End Get
		End Property

		<Description("A SizeF that defines the starting point of the IndicatorBar."), _
		Category("Appearance")> _
		Public Overridable Property StartOffset() As SizeF
			Get
				Return myStartOffset
			End Get
			Set(ByVal value As SizeF)
				Dim old As SizeF = myStartOffset
				If (old <> value) Then
					myStartOffset = value
					ResetPath()
					' ChangeValue restores this change with GetSize(undo).
					Changed(ChangedStartOffset, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
				End If
			End Set
		End Property

		<Description("Determines the tickness of the bar when drawn."), _
		Category("Appearance"), _
		DefaultValue(10)> _
		Public Overridable Property Thickness() As Single
			Get
				Return myThickness
			End Get
			Set(ByVal value As Single)
				Dim old As Single = myThickness
				If (old <> value) Then
					ResetPath()
					myThickness = value
					' ChangeValue restores this change with GetFloat(undo).
					Changed(ChangedThickness, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
				End If
			End Set
		End Property

#End Region

		''' <summary>
		''' Subhint codes that ChangeValue switches on; the elliptical subclass adds 13410.
		''' </summary>
		Public Const ChangedStartOffset As Integer = 13401
		Public Const ChangedThickness As Integer = 13400
		Public Const InsertedPhase As Integer = 13402
		Public Const RemovedPhase As Integer = 13403
		Public Const ReplacedPhase As Integer = 13404

		Public Sub AddPhase(ByVal p As Phase)
			' Inserting at PhaseCount appends, so the append produces the same InsertedPhase
			' record as any insertion.
			InsertPhase(PhaseCount, p)
		End Sub

		''' <summary>
		''' Replays a recorded change; undo reverses it. Phase records carry the index in OldInt and
		''' the phase in OldValue, so insert and remove are mirror images of each other.
		''' </summary>
		Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
			Select Case (e.SubHint)
				Case ChangedThickness
					Thickness = e.GetFloat(undo)
					Return
				Case ChangedStartOffset
					StartOffset = e.GetSize(undo)
					Return
				Case InsertedPhase
					' An index past the end is appended rather than inserted, and removal at such
					' an index is skipped.
					Dim i As Integer = e.OldInt
					If (undo) Then
						If (i < PhaseCount) Then
							myPhases.RemoveAt(i)
						End If
					Else
						If (i < PhaseCount) Then
							myPhases.Insert(i, e.OldValue)
						Else
							myPhases.Add(e.OldValue)
						End If
					End If
					Return
				Case RemovedPhase
					Dim i As Integer = e.OldInt
					If (undo) Then
						If (i < PhaseCount) Then
							myPhases.Insert(i, e.OldValue)
						Else
							myPhases.Add(e.OldValue)
						End If
					Else
						If (i < PhaseCount) Then
							myPhases.RemoveAt(i)
						End If
					End If
					Return
				Case ReplacedPhase
					' GetValue(undo) yields the old phase when undoing and the new one when
					' redoing; both were recorded under the same index.
					Dim idx As Integer = e.OldInt
					If (idx < PhaseCount) Then
						myPhases(idx) = e.GetValue(undo)
					End If
					Return
			End Select
			' Subhints not handled above fall through to Indicator's handling.
			MyBase.ChangeValue(e, undo)
		End Sub

		''' <summary>
		''' The indicator's own path spans scale minimum to current Value, independent of any
		''' phases.
		''' </summary>
		Protected Overrides Sub ComputePath(ByVal path As GraphicsPath)
			If (Me.Scale IsNot Nothing) Then
				GetPhasePath(path, Me.Scale.Minimum, Me.Value)
			End If
		End Sub

		''' <summary>
		''' Throws for any index when there are no phases.
		''' </summary>
		Public Function GetPhase(ByVal i As Integer) As Phase
			If (i < 0) OrElse (i >= PhaseCount) Then
				Throw New ArgumentException("IndicatorBar.GetPhaseAt given an invalid index")
			End If
			Dim e As IEnumerator = myPhases.GetEnumerator
			Dim j As Integer
			' MoveNext runs i+1 times so Current lands on element i; for example, i=2 takes three
			' steps.
			For j = 0 To i
				e.MoveNext()
			Next
			Return CType(e.Current, Phase)
		End Function

		''' <summary>
		''' Builds a closed band of width Thickness centred on the straight line between the scale
		''' points for min and max, shifted by StartOffset, so it assumes a linear scale.
		''' </summary>
		Public Overridable Sub GetPhasePath(ByVal path As GraphicsPath, ByVal min As Double, ByVal max As Double)
			Dim scale As IGraduatedScale = Me.Scale
			If (scale IsNot Nothing) Then
				Dim fuzz As Single = Me.Thickness / 2
				Dim pBase As PointF = scale.GetPointForValue(scale.Minimum)
				Dim size As SizeF = Me.StartOffset
				Dim pFrom As PointF = New PointF(pBase.X + size.Width, pBase.Y + size.Height)
				Dim p1 As PointF = scale.GetPointForValue(min)
				Dim p2 As PointF = scale.GetPointForValue(max)
				' Because pFrom is pBase plus StartOffset, dx and dy equal the offset itself.
				Dim dx As Single = pFrom.X - pBase.X
				Dim dy As Single = pFrom.Y - pBase.Y
				p1 = New PointF(p1.X + dx, p1.Y + dy)
				p2 = New PointF(p2.X + dx, p2.Y + dy)
				' For example, p1=(10,50), p2=(90,50) and Thickness 10 give the rectangle
				' (10,45,80,10).
				If (p1.Y = p2.Y) Then
					' horizontal line
					path.AddRectangle(New RectangleF(Math.Min(p1.X, p2.X), p1.Y - fuzz, Math.Abs(p1.X - p2.X), 2 * fuzz))
				ElseIf (p1.X = p2.X) Then
					' vertical line
					path.AddRectangle(New RectangleF(p1.X - fuzz, Math.Min(p1.Y, p2.Y), 2 * fuzz, Math.Abs(p1.Y - p2.Y)))
				Else
					' should handle all other cases of linear scale
					Dim s As Single = -(p1.X - p2.X) / (p1.Y - p2.Y)
					' s is the slope of the perpendicular, so (deltaX, deltaY) has length fuzz
					' across the bar. For p1=(0,0), p2=(10,10) and fuzz 5: s=-1, deltaY≈3.54,
					' deltaX≈-3.54.
					Dim deltaY As Single = CType(Math.Sqrt(fuzz ^ 2 * s ^ 2 / (1 + s ^ 2)), Single)
					Dim deltaX As Single = deltaY / s
					Dim pt1 As PointF = New PointF(p1.X - deltaX, p1.Y - deltaY)
					Dim pt2 As PointF = New PointF(p2.X - deltaX, p2.Y - deltaY)
					Dim pt3 As PointF = New PointF(p2.X + deltaX, p2.Y + deltaY)
					Dim pt4 As PointF = New PointF(p1.X + deltaX, p1.Y + deltaY)
					' The corners run down one side and back up the other, so the outline does not
					' cross itself.
					path.AddLine(pt1, pt2)
					path.AddLine(pt2, pt3)
					path.AddLine(pt3, pt4)
					path.AddLine(pt4, pt1)
					path.CloseFigure()
				End If
			End If
		End Sub

		''' <summary>
		''' A negative index throws, while an index at or past the end appends. In that case i
		''' becomes the real position, so with 2 phases, i=7 is recorded as 2.
		''' </summary>
		Public Sub InsertPhase(ByVal i As Integer, ByVal p As Phase)
			If (i < 0) Then
				Throw New ArgumentException("IndicatorBar.InsertPhaseAt given an invalid index")
			End If
			If (myPhases Is Nothing) Then myPhases = New ArrayList
			If (i < PhaseCount) Then
				myPhases.Insert(i, p)
			Else
				i = myPhases.Add(p)
			End If
			Changed(InsertedPhase, i, p, NullRect, 0, Nothing, NullRect)
		End Sub

		''' <summary>
		''' Phases paint over the base indicator in list order, so later phases cover earlier ones.
		''' A single path is reused through Reset.
		''' </summary>
		Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
			MyBase.Paint(g, view)
			If (myPhases IsNot Nothing) Then
				Dim path As GraphicsPath = New GraphicsPath
				Dim p As Phase
				For Each p In myPhases
					path.Reset()
					PaintPhase(g, view, p, path)
				Next
				path.Dispose()
			End If
		End Sub

		''' <summary>
		''' A phase starting above Value draws nothing; otherwise it is clipped at Value. For
		''' example, phase 20–60 with Value 45 fills 20–45. The fill is skipped for Color.Empty, and
		''' the outline is drawn only when Pen is set.
		''' </summary>
		Public Overridable Sub PaintPhase(ByVal g As Graphics, ByVal view As GoView, ByVal phase As Phase, ByVal path As GraphicsPath)
			If (phase.Min <= Me.Value) Then
				GetPhasePath(path, phase.Min, System.Math.Min(phase.Max, Me.Value))
				If (phase.Color <> Color.Empty) Then
					Dim brush As SolidBrush = New SolidBrush(phase.Color)
					GoShape.DrawPath(g, view, Nothing, brush, path)
					brush.Dispose()
				End If
				If (Me.Pen IsNot Nothing) Then
					GoShape.DrawPath(g, view, Me.Pen, Nothing, path)
				End If
			End If
		End Sub

		Public Sub RemovePhase(ByVal p As Phase)
			If (myPhases IsNot Nothing) AndAlso myPhases.Contains(p) Then
				' The index is captured before removal so undo can reinsert at the same position.
				Dim i As Integer = myPhases.IndexOf(p)
				myPhases.Remove(p)
				Changed(RemovedPhase, i, p, NullRect, 0, Nothing, NullRect)
			End If
		End Sub

		Public Sub RemovePhase(ByVal i As Integer)
			If (i < 0) OrElse (i >= PhaseCount) Then
				Throw New ArgumentException("IndicatorBar.RemovePhase given an invalid index")
			End If
			Dim p As Phase = myPhases(i)
			' Delegates to the object overload so both paths record the same RemovedPhase change.
			RemovePhase(p)
		End Sub

		Public Sub SetPhase(ByVal i As Integer, ByVal p As Phase)
			' GetPhase supplies the index check and throws when out of range. Assigning the same
			' instance records nothing.
			Dim old As Phase = GetPhase(i)
			If (old IsNot p) Then
				myPhases(i) = p
				Changed(ReplacedPhase, i, old, NullRect, i, p, NullRect)
			End If
		End Sub


		''' <summary>
		''' Without a scale it defers to Indicator. Otherwise it tests against a segment of length
		''' Thickness across the bar at the offset Value point.
		''' </summary>
		Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
			Dim scale As IGraduatedScale = Me.Scale
			If (scale Is Nothing) Then
				Return MyBase.ContainsPoint(p)
			End If

			Dim pa As PointF, pb As PointF, halfR As Single = Me.Thickness / 2, xnearest As PointF

			Dim pBase As PointF = scale.GetPointForValue(scale.Minimum)
			Dim pVal As PointF = scale.GetPointForValue(Me.Value)
			Dim size As SizeF = Me.StartOffset
			Dim pFrom As PointF = New PointF(pBase.X + size.Width, pBase.Y + size.Height)
			Dim pTx As PointF = New PointF(pVal.X + (pFrom.X - pBase.X), pVal.Y + (pFrom.Y - pBase.Y))

			' A horizontal bar gets a vertical cross segment and a vertical bar a horizontal one.
			' Other slopes use the same perpendicular computation as GetPhasePath.
			If (pTx.Y = pFrom.Y) Then
				pa = New PointF(pTx.X, pTx.Y - halfR)
				pb = New PointF(pTx.X, pTx.Y + halfR)
			ElseIf (pTx.X = pFrom.X) Then
				pa = New PointF(pTx.X - halfR, pTx.Y)
				pb = New PointF(pTx.X + halfR, pTx.Y)
			Else
				' should handle all other cases of linear scale
				Dim s As Single = -(pFrom.X - pTx.X) / (pFrom.Y - pTx.Y)
				Dim deltaY As Single = CType(Math.Sqrt(halfR ^ 2 * s ^ 2 / (1 + s ^ 2)), Single)
				Dim deltaX As Single = deltaY / s
				pa = New PointF(pTx.X + deltaX, pTx.Y + deltaY)
				pb = New PointF(pTx.X - deltaX, pTx.Y - deltaY)
			End If

			' Fills xnearest with the nearest point for p relative to pa and pb.
			GoStroke.NearestPointOnLine(pa, pb, p, xnearest)

			' For example, an offset of (2,2) gives 8, which is at most 9, so it counts as a hit.
			If ((p.X - xnearest.X) ^ 2 + (p.Y - xnearest.Y) ^ 2 <= LINE_FUZZ ^ 2) Then
				Return True
			End If
			Return False
		End Function

	End Class

	''' <summary>
	''' Fills a ring segment between an outer arc on Bounds and an inner arc inset by Thickness.
	''' Angles are measured from the centre of the scale's bounds, and FillClockwise sets the
	''' direction.
	''' </summary>
	<Serializable()> _
	Public Class IndicatorBarElliptical
		Inherits IndicatorBar

		Private Const LINE_FUZZ As Single = 3

#Region " Properties "
		<Description("Determines Whether the IndicatorBar will sweep clockwise or counter-clockwise."), _
		Category("Appearance"), _
		DefaultValue(True)> _
		Public Property FillClockwise() As Boolean
			Get
				Return myFillClockwise
			End Get
			Set(ByVal value As Boolean)
				Dim old As Boolean = Me.FillClockwise
				If (old <> value) Then
					myFillClockwise = value
					ResetPath()
					Changed(ChangedFillClockwise, 0, old, NullRect, 0, value, NullRect)
				End If
			End Set
		End Property

#End Region

		Public Const ChangedFillClockwise As Integer = 13410

		''' <summary>
		''' Defaults to True, matching the DefaultValue attribute.
		''' </summary>
		Private myFillClockwise As Boolean = True

		Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
			If (e.SubHint = ChangedFillClockwise) Then
				FillClockwise = CType(e.GetValue(undo), Boolean)
			Else
				MyBase.ChangeValue(e, undo)
			End If
		End Sub

		''' <summary>
		''' Returns False without a scale rather than deferring to the base class. It tests a radial
		''' segment of length Thickness running inward from the arc end at the value angle.
		''' </summary>
		Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
			Dim scale As IGraduatedScale = Me.Scale
			If (scale IsNot Nothing) Then
				Dim pVal As PointF = scale.GetPointForValue(Me.Value)
				Dim rG As RectangleF = CType(scale, GoObject).Bounds
				Dim angle0 As Single = GoStroke.GetAngle(pVal.X - (rG.X + rG.Width / 2), pVal.Y - (rG.Y + rG.Height / 2))

				Dim rect As RectangleF = Me.Bounds ' Same bounds as arc path

				' Get end point of arc by adding a teensy weensy bit of arc
				Dim gp As GraphicsPath = New GraphicsPath
				' A 1-degree arc ending at angle0 makes GetLastPoint the outer-edge point at the
				' value.
				gp.AddArc(rect, angle0 - 1, 1)
				Dim end1 As PointF = gp.GetLastPoint()
				gp.Dispose()

				Dim halfR As Single = Me.Thickness
				Dim pc As PointF = Me.Center
				Dim pa As PointF
				' Each branch steps from end1 toward Center. With end1=(110,100), pc=(100,100) and
				' Thickness 10, pa is (100,100).
				If (end1.Y = pc.Y) Then
					pa = New PointF(end1.X - Math.Sign(end1.X - pc.X) * halfR, end1.Y)
				ElseIf (end1.X = pc.X) Then
					pa = New PointF(end1.X, end1.Y - Math.Sign(end1.Y - pc.Y) * halfR)
				Else
					Dim s As Single = (end1.Y - pc.Y) / (end1.X - pc.X) ' slope
					Dim deltaY As Single = CType(Math.Sqrt(halfR ^ 2 * s ^ 2 / (1 + s ^ 2)), Single)
					' deltaY is negated when the end lies above centre so the step heads toward
					' pc. Dividing by s then keeps pa on the radial line.
					If (end1.Y < pc.Y) Then
						deltaY *= -1
					End If
					Dim deltaX As Single = deltaY / s
					pa = New PointF(end1.X - deltaX, end1.Y - deltaY)
				End If
				Dim xnearest As PointF

				GoStroke.NearestPointOnLine(pa, end1, p, xnearest)

				If ((p.X - xnearest.X) ^ 2 + (p.Y - xnearest.Y) ^ 2 <= LINE_FUZZ ^ 2) Then
					Return True
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Adds nothing when the scale is missing or is not a GoObject. The outer arc is traced
		''' forward and the inner arc backward, so CloseAllFigures joins them into one ring outline.
		''' </summary>
		Public Overrides Sub GetPhasePath(ByVal path As GraphicsPath, ByVal min As Double, ByVal max As Double)
			Dim scale As IGraduatedScale = Me.Scale
			If (scale Is Nothing) Then
				Exit Sub
			End If
			Dim lsdm As Single = Me.Thickness
			Dim p1 As PointF = scale.GetPointForValue(min)
			Dim p2 As PointF = scale.GetPointForValue(max)
			Dim gobj As GoObject = TryCast(Me.Scale, GoObject)
			If (gobj IsNot Nothing) Then

				Dim rG As RectangleF = gobj.Bounds
				Dim startAngle As Single = GoStroke.GetAngle(p1.X - (rG.X + rG.Width / 2), p1.Y - (rG.Y + rG.Height / 2))
				Dim endAngle As Single = GoStroke.GetAngle(p2.X - (rG.X + rG.Width / 2), p2.Y - (rG.Y + rG.Height / 2))

				Dim trueSweep As Single = endAngle - startAngle
				' A negative sweep gains 360 so the arc runs forward. For example, start 300 and
				' end 30 give -270, which becomes 90. Equal angles with different values become a
				' full 360.
				If (trueSweep < 0) OrElse ((trueSweep = 0) AndAlso (min <> max)) Then
					trueSweep += 360
				End If
				' Counter-clockwise reuses the same endpoints the other way round, so 90 becomes
				' -270.
				If (Not Me.FillClockwise) AndAlso (trueSweep <> 0) Then trueSweep -= 360

				Dim r2 As RectangleF = Me.Bounds ' Same bounds as Arc
				path.AddArc(r2, startAngle, trueSweep)
				GraduatedScale.InflateRect(r2, -lsdm, -lsdm)
				' These clamps keep the inner arc's size positive when Thickness reaches the
				' radius.
				If (r2.Width <= 0) Then
					r2.Width = 1
				End If
				If (r2.Height <= 0) Then
					r2.Height = 1
				End If
				' The arc starts at the outer arc's end angle and sweeps back, so the inner edge
				' returns to the start.
				path.AddArc(r2, startAngle + trueSweep, -trueSweep)
				path.CloseAllFigures()
			End If
		End Sub

	End Class

End Namespace

Imports System.Drawing
Imports System.Globalization

Namespace GoWeb

    ''' <summary>
    ''' The base of the view's mouse tools. Every handler does nothing unless overridden.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class GoTool
        Implements IGoTool

        ''' <summary>
        ''' The view is stored as given. FirstInput, LastInput, Selection and most handlers read
        ''' through it, so they fail with a null reference if it is Nothing.
        ''' </summary>
        Public Sub New(ByVal view As GoView)
            myView = view
        End Sub

        Public Property View() As GoView Implements IGoTool.View
            Get
                Return myView
            End Get
            Set(ByVal value As GoView)
                myView = value
            End Set
        End Property

        Public ReadOnly Property FirstInput() As GoInputEventArgs
            Get
                Return myView.FirstInput
            End Get
        End Property

        Public ReadOnly Property LastInput() As GoInputEventArgs
            Get
                Return myView.LastInput
            End Get
        End Property

        Public ReadOnly Property Selection() As GoSelection
            Get
                Return myView.Selection
            End Get
        End Property

        ''' <summary>
        ''' By default a tool can always start. A tool from this base placed in one of the view's
        ''' tool lists will therefore be chosen whenever the list reaches it.
        ''' </summary>
        Public Overridable Function CanStart() As Boolean Implements IGoTool.CanStart
            Return True
        End Function

        Public Overridable Sub Start() Implements IGoTool.Start
        End Sub

        Public Overridable Sub [Stop]() Implements IGoTool.Stop
        End Sub

        Public Overridable Sub DoMouseDown() Implements IGoTool.DoMouseDown
        End Sub

        Public Overridable Sub DoMouseMove() Implements IGoTool.DoMouseMove
        End Sub

        Public Overridable Sub DoMouseUp() Implements IGoTool.DoMouseUp
        End Sub

        Public Overridable Sub DoMouseWheel() Implements IGoTool.DoMouseWheel
            ' Unless overridden, the wheel is handed to the view's DoWheel with the last input.
            myView.DoWheel(LastInput)
        End Sub

        Public Overridable Sub DoKeyDown() Implements IGoTool.DoKeyDown
        End Sub

        Public Overridable Sub DoCancelMouse() Implements IGoTool.DoCancelMouse
            ' Cancelling the mouse ends this tool through StopTool.
            StopTool()
        End Sub

        ''' <summary>Selects the selectable object at the input point, or clears the selection.</summary>
        Public Overridable Sub DoSelect(ByVal evt As GoInputEventArgs)
            ' Picking is at the event's document point and only finds selectable objects.
            Dim obj As GoObject = myView.PickObject(True, False, evt.DocPoint, True)
            If obj Is Nothing Then
                ' Clicking empty space clears the selection only without Control or Shift. With a
                ' modifier held, the selection is kept.
                If Not evt.Control AndAlso Not evt.Shift Then Selection.Clear()
                Return
            End If
            If evt.Control Then
                Selection.Toggle(obj)
            ElseIf evt.Shift Then
                Selection.Add(obj)
            ElseIf Not Selection.Contains(obj) Then
                Selection.Select(obj)
            End If
        End Sub

        ''' <summary>Passes the click to the view as a single, double or context click.</summary>
        Public Overridable Sub DoClick(ByVal evt As GoInputEventArgs)
            ' The context button is checked first, so a context-button double-click still goes to
            ' DoContextClick.
            If evt.IsContextButton Then
                myView.DoContextClick(evt)
            ElseIf evt.DoubleClick Then
                myView.DoDoubleClick(evt)
            Else
                myView.DoSingleClick(evt)
            End If
        End Sub

        ''' <summary>Goes back to the view's default tool.</summary>
        Public Sub StopTool()
            ' This does nothing when there is no view or when another tool is current. It only
            ' resets the view's Tool when this tool is the active one.
            If myView Is Nothing Then Return
            If myView.Tool Is Me Then myView.Tool = Nothing
        End Sub

        Private myView As GoView
    End Class

    ''' <summary>
    ''' The default tool: it starts the first tool of the mouse-down, -move or -up list that can
    ''' start, else selects and clicks.
    ''' </summary>
    <Serializable()> _
    Public Class GoToolManager
        Inherits GoTool

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
        End Sub

        ''' <summary>
        ''' The list is searched in order, so earlier tools take priority. The first whose CanStart
        ''' returns True becomes the view's Tool. An empty list, or one where no tool can start,
        ''' returns False and changes nothing.
        ''' </summary>
        Private Function StartFrom(ByVal tools As IList) As Boolean
            For Each t As IGoTool In tools
                If t.CanStart() Then
                    View.Tool = t
                    Return True
                End If
            Next
            Return False
        End Function

        Public Overrides Sub DoMouseDown()
            ' On mouse-down and mouse-move the manager only tries to hand off. If no tool can
            ' start, nothing else happens.
            StartFrom(View.MouseDownTools)
        End Sub

        Public Overrides Sub DoMouseMove()
            StartFrom(View.MouseMoveTools)
        End Sub

        Public Overrides Sub DoMouseUp()
            ' When no mouse-up tool starts, the selection is updated before the click is
            ' dispatched. Click handlers therefore see the new selection.
            If Not StartFrom(View.MouseUpTools) Then
                DoSelect(LastInput)
                DoClick(LastInput)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Selects the objects in the rectangle dragged from FirstInput to LastInput.
    ''' </summary>
    <Serializable()> _
    Public Class GoToolRubberBanding
        Inherits GoTool

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
        End Sub

        ''' <summary>Starts on a drag that began over no selectable object.</summary>
        Public Overrides Function CanStart() As Boolean
            ' All three conditions must hold: the view allows selecting, the pointer has moved
            ' (equal points mean no drag), and the press point is over no selectable object. A
            ' drag that starts on an object is left to other tools.
            If Not View.CanSelectObjects() Then Return False
            Dim a As PointF = FirstInput.DocPoint, b As PointF = LastInput.DocPoint
            If a = b Then Return False
            Return View.PickObject(True, False, a, True) Is Nothing
        End Function

        Public Overrides Sub DoMouseUp()
            Dim r As RectangleF = Box
            Dim evt As GoInputEventArgs = LastInput
            ' Without Control or Shift the new rectangle replaces the selection. With either key
            ' held, the hits are added to the existing selection.
            If Not evt.Control AndAlso Not evt.Shift Then Selection.Clear()
            ' The starting and finished notifications bracket the whole batch of adds, so
            ' listeners can handle it as one change.
            View.RaiseSelectionStarting()
            For Each obj As GoObject In View.Document
                If Not obj.CanSelect() Then Continue For
                Dim hit As Boolean
                ' With SelectableOnlyContained an object must lie wholly inside the box. With any
                ' other style, touching the box is enough.
                If View.SelectInRectangleStyle = GoPickInRectangleStyle.SelectableOnlyContained Then
                    hit = obj.ContainedByRectangle(r)
                Else
                    hit = obj.Bounds.IntersectsWith(r)
                End If
                If hit Then Selection.Add(obj)
            Next
            View.RaiseSelectionFinished()
            StopTool()
        End Sub

        Public ReadOnly Property Box() As RectangleF
            Get
                Dim a As PointF = FirstInput.DocPoint, b As PointF = LastInput.DocPoint
                ' The box is normalised, whatever direction the drag went. For example, a first
                ' point (50,40) and a last point (10,70) give (10,40,40,30).
                Return New RectangleF(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Abs(b.X - a.X), Math.Abs(b.Y - a.Y))
            End Get
        End Property
    End Class

    ''' <summary>A dragged rectangle sets ZoomedView's DocPosition and DocScale to show it.</summary>
    <Serializable()> _
    Public Class GoToolZooming
        Inherits GoToolRubberBanding

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
        End Sub

        Public Property ZoomedView() As GoView
            Get
                Return myZoomedView
            End Get
            Set(ByVal value As GoView)
                myZoomedView = value
            End Set
        End Property

        Public Overrides Function CanStart() As Boolean
            ' Unlike rubber-banding, only movement is required. There are no selection-permission
            ' or pick checks, so a zoom drag may start over an object.
            Return FirstInput.DocPoint <> LastInput.DocPoint
        End Function

        Public Overrides Sub DoMouseUp()
            ' With no ZoomedView set, the tool zooms its own view.
            Dim zv As GoView = If(myZoomedView, View)
            Dim r As RectangleF = Box
            ' A box with zero width or height, such as a straight-line drag, skips the zoom but
            ' still ends the tool.
            If r.Width > 0 AndAlso r.Height > 0 Then
                Dim disp As Rectangle = zv.DisplayRectangle
                ' The smaller ratio is used so the whole box fits in the display. For example, an
                ' 800x600 display and a 200x100 box give min(4,6) = 4, and the box's top-left
                ' becomes the new DocPosition.
                Dim s As Single = Math.Min(disp.Width / r.Width, disp.Height / r.Height)
                zv.DocScale = s
                zv.DocPosition = New PointF(r.X, r.Y)
            End If
            StopTool()
        End Sub

        Private myZoomedView As GoView
    End Class

    ''' <summary>
    ''' The rectangle of an overview that shows the observed view's extent; moving it scrolls
    ''' the observed view.
    ''' </summary>
    <Serializable()> _
    Public Class GoOverviewRectangle
        Inherits GoRectangle

        Public Sub New()
            MyBase.New()
            ' The thick pen and the absence of a brush leave the observed content visible through
            ' the rectangle.
            Pen = New Pen(Color.Black, 2)
            Brush = Nothing
            Resizable = True
        End Sub

        ''' <summary>The overview whose default layer holds this rectangle.</summary>
        Public ReadOnly Property Overview() As GoOverview
            Get
                Return TryCast(View, GoOverview)
            End Get
        End Property

        ''' <summary>Keeps the rectangle inside the observed document.</summary>
        Public Function ComputeMove(ByVal origLoc As PointF, ByVal newLoc As PointF) As PointF
            ' The location is clamped into the observed document's area. For example, with the
            ' document at (0,0) sized 1000x800 and a 300x200 rectangle, a request of (900,-50)
            ' becomes (700,0). Without an overview or observed view, the requested location is
            ' returned unchanged.
            Dim obs As GoView = If(Overview Is Nothing, Nothing, Overview.Observed)
            If obs Is Nothing Then Return newLoc
            Dim tl As PointF = obs.DocumentTopLeft
            Dim sz As SizeF = obs.DocumentSize
            Dim b As RectangleF = Bounds
            Dim x As Single = Math.Max(tl.X, Math.Min(newLoc.X, tl.X + sz.Width - b.Width))
            Dim y As Single = Math.Max(tl.Y, Math.Min(newLoc.Y, tl.Y + sz.Height - b.Height))
            ' When the document is narrower or shorter than the rectangle, that coordinate is
            ' pinned to the document's left or top edge.
            If sz.Width < b.Width Then x = tl.X
            If sz.Height < b.Height Then y = tl.Y
            Return New PointF(x, y)
        End Function

        ''' <summary>Sets the bounds from the observed view's extent, without feeding back.</summary>
        Public Sub UpdateRectFromView()
            Dim obs As GoView = If(Overview Is Nothing, Nothing, Overview.Observed)
            If obs Is Nothing Then Return
            ' Initializing makes OnBoundsChanged return early, so copying the view's extent does
            ' not scroll the observed view back. Finally clears the flag even if setting Bounds
            ' throws.
            Initializing = True
            Try
                Bounds = obs.DocExtent
            Finally
                Initializing = False
            End Try
        End Sub

        Public Overrides Sub DoMove(ByVal view As GoView, ByVal origLoc As PointF, ByVal newLoc As PointF)
            ' Dragging the rectangle goes through ComputeMove, so a drag cannot carry it outside
            ' the observed document.
            Location = ComputeMove(origLoc, newLoc)
        End Sub

        ''' <summary>A new place or size scrolls or zooms the observed view.</summary>
        Protected Overrides Sub OnBoundsChanged(ByVal old As RectangleF)
            MyBase.OnBoundsChanged(old)
            ' Bounds set by UpdateRectFromView are skipped here, so there is no feedback loop
            ' between the overview and the observed view.
            If Initializing Then Return
            Dim obs As GoView = If(Overview Is Nothing, Nothing, Overview.Observed)
            If obs Is Nothing Then Return
            Dim b As RectangleF = Bounds
            ' Only a size change alters the scale, and only the width is used. For example, an
            ' 800-pixel display with a 400-wide rectangle gives a DocScale of 2. A zero width is
            ' skipped to avoid dividing by zero.
            If b.Size <> old.Size AndAlso b.Width > 0 Then
                Dim disp As Rectangle = obs.DisplayRectangle
                obs.DocScale = disp.Width / b.Width
            End If
            ' The position is applied on every bounds change, whether or not the size changed.
            obs.DocPosition = New PointF(b.X, b.Y)
        End Sub

    End Class

    ''' <summary>Information about a part that the browser script shows or sends back.</summary>
    <Serializable()> _
    Public Class GoPartInfo

        Public Sub New(ByVal renderer As IGoPartInfoRenderer)
            ' The renderer is not serialized, so after deserialization this field is Nothing.
            myRenderer = renderer
        End Sub

        Default Public Property Item(ByVal name As String) As Object
            Get
                ' A name that is not set reads as Nothing, which is the Hashtable result for a
                ' missing key.
                Return myEntries(name)
            End Get
            Set(ByVal value As Object)
                ' Assigning Nothing removes the entry, so ToString leaves it out rather than
                ' writing null.
                If value Is Nothing Then
                    myEntries.Remove(name)
                Else
                    myEntries(name) = value
                End If
            End Set
        End Property

        Public Property ID() As String
            Get
                Return CStr(Item("ID"))
            End Get
            Set(ByVal value As String)
                Item("ID") = value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return CStr(Item("Text"))
            End Get
            Set(ByVal value As String)
                Item("Text") = value
            End Set
        End Property

        Public Property SingleClick() As String
            Get
                Return CStr(Item("SingleClick"))
            End Get
            Set(ByVal value As String)
                Item("SingleClick") = value
            End Set
        End Property

        Public Property DoubleClick() As String
            Get
                Return CStr(Item("DoubleClick"))
            End Get
            Set(ByVal value As String)
                Item("DoubleClick") = value
            End Set
        End Property

        Public Property ContextClick() As String
            Get
                Return CStr(Item("ContextClick"))
            End Get
            Set(ByVal value As String)
                Item("ContextClick") = value
            End Set
        End Property

        ''' <summary>A script object literal of the set entries, in name order.</summary>
        Public Overrides Function ToString() As String
            ' Ordinal sorting of the keys makes equal sets of entries give identical text,
            ' whatever the order they were added. Equals and GetHashCode depend on this.
            Dim names As New ArrayList(myEntries.Keys)
            names.Sort(StringComparer.Ordinal)
            Dim sb As New System.Text.StringBuilder("{")
            Dim first As Boolean = True
            For Each n As String In names
                If Not first Then sb.Append(",")
                first = False
                ' Names are written without quoting or escaping.
                sb.Append(n).Append(":")
                Dim v As Object = myEntries(n)
                ' Booleans become true or false. Integer, Single and Double values use the
                ' invariant culture, so 1.5 never turns into 1,5. Every other value is quoted with
                ' SQuote. For example, ID "n1" and Text "a" give {ID:'n1',Text:'a'}.
                If TypeOf v Is Boolean Then
                    sb.Append(If(CBool(v), "true", "false"))
                ElseIf TypeOf v Is Integer OrElse TypeOf v Is Single OrElse TypeOf v Is Double Then
                    sb.Append(Convert.ToString(v, CultureInfo.InvariantCulture))
                Else
                    sb.Append(SQuote(Convert.ToString(v, CultureInfo.InvariantCulture)))
                End If
            Next
            sb.Append("}")
            Return sb.ToString()
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim o As GoPartInfo = TryCast(obj, GoPartInfo)
            ' Equality and the hash code both come from the ToString text, so they consider only
            ' the entries and never the renderer.
            Return o IsNot Nothing AndAlso o.ToString() = ToString()
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ToString().GetHashCode()
        End Function

        ''' <summary>A single-quoted script string; Nothing gives null.</summary>
        Public Shared Function SQuote(ByVal s As String) As String
            ' Backslash, the single quote, CR and LF are escaped, and other characters pass
            ' unchanged. For example, it's becomes 'it\'s'.
            If s Is Nothing Then Return "null"
            Dim sb As New System.Text.StringBuilder("'")
            For Each c As Char In s
                Select Case c
                    Case "\"c
                        sb.Append("\\")
                    Case "'"c
                        sb.Append("\'")
                    Case ControlChars.Cr
                        sb.Append("\r")
                    Case ControlChars.Lf
                        sb.Append("\n")
                    Case Else
                        sb.Append(c)
                End Select
            Next
            sb.Append("'")
            ' Each "</" is rewritten as "<\/", so a closing tag inside the string cannot end a
            ' surrounding script block in a page.
            Return sb.ToString().Replace("</", "<\/")
        End Function

        <NonSerialized()> _
        Private myRenderer As IGoPartInfoRenderer
        Private myEntries As New Hashtable()
    End Class

    ''' <summary>A request for one page of a printed (or tiled) image of a view.</summary>
    <Serializable()> _
    Public Class GoWebPrintInfo
        ''' <summary>
        ''' Defaults describe one page at scale 1. PageX and PageY pick a page within the
        ''' PagesAcross by PagesDown grid.
        ''' </summary>
        Public Scale As Single = 1
        Public PositionX As Single
        Public PositionY As Single
        Public ImageWidth As Integer
        Public ImageHeight As Integer
        Public PageX As Integer
        Public PageY As Integer
        Public PagesAcross As Integer = 1
        Public PagesDown As Integer = 1
    End Class

    ''' <summary>A serialisable holder of a Unit (value and type).</summary>
    <Serializable()> _
    Public Class GoWebUnit
        ''' <summary>
        ''' The value, type and emptiness of the Unit are captured so MakeUnit can rebuild an
        ''' equivalent Unit.
        ''' </summary>
        Public Sub New(ByVal u As System.Web.UI.WebControls.Unit)
            myValue = u.Value
            myType = u.Type
            myEmpty = u.IsEmpty
        End Sub

        Public Shared Function MakeUnit(ByVal w As GoWebUnit) As System.Web.UI.WebControls.Unit
            ' A Nothing holder or an empty unit both come back as Unit.Empty.
            If w Is Nothing OrElse w.myEmpty Then Return System.Web.UI.WebControls.Unit.Empty
            Select Case w.myType
                Case System.Web.UI.WebControls.UnitType.Pixel
                    ' Pixel and point values go through CInt, which rounds to the nearest integer
                    ' with halves to even, so 10.5 gives 10. Percentages keep the full Double.
                    ' Other types use the general constructor.
                    Return System.Web.UI.WebControls.Unit.Pixel(CInt(w.myValue))
                Case System.Web.UI.WebControls.UnitType.Percentage
                    Return System.Web.UI.WebControls.Unit.Percentage(w.myValue)
                Case System.Web.UI.WebControls.UnitType.Point
                    Return System.Web.UI.WebControls.Unit.Point(CInt(w.myValue))
                Case Else
                    Return New System.Web.UI.WebControls.Unit(w.myValue, w.myType)
            End Select
        End Function

        Private myValue As Double
        Private myType As System.Web.UI.WebControls.UnitType
        Private myEmpty As Boolean
    End Class

End Namespace

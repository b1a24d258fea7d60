#Region "Imports"
Imports System.Text
Imports System.Globalization
Imports System.Drawing
Imports MimeVex.Web.UI
#End Region

Namespace GoWeb

    '-- part info navigation support (through Overview) --

    ' The GoView has a GoViewDataRenderer that is responsible for
    '   converting the part information, click actions, tooltips, cursors
    '   and context menus into a JavaScript string prior to the view being
    '   sent to the client's browser.  This class is used by the GoView
    '   to render JavaScript code that deals with simple, mostly static data.
    <Serializable()> _
    Public Class GoViewDataRenderer
        Implements IGoPartInfoRenderer

#Region "Constructors"
        '
        ' Initializes a new instance of the <see cref="GoViewDataRenderer"/> class.
        ' </summary>
        ' <param name="view">The view.</param>
        ' <exception cref="System.ArgumentNullException">view</exception>
        Public Sub New(ByVal view As GoView)
            ' Every script name and coordinate is taken from the view, so a renderer cannot exist
            ' without one.
            If view Is Nothing Then
                Throw New ArgumentNullException("view")
            End If
            myView = view
        End Sub
#End Region

#Region "Variables"
        '
        ' Does this view support context menus
        ' </summary>
        Private myContextMenus As Boolean = True
        '
        ' Does this view support cursors
        ' </summary>
        Private myCursors As Boolean = True
        '
        ' Does this view support part infos
        ' </summary>
        Private myPartInfos As Boolean = True
        '
        ' Does this view support part infos for labels
        '   that can not be edit by the user.  
        ' </summary>
        Private myPartInfosIfLabelNotEditable As Boolean = True

        '
        ' Does this view support tooltips
        ' </summary>
        Private myToolTips As Boolean = True

#End Region

#Region "GoView data referenced by the data renderer"

        '
        ' Gets or sets the view. This is usually the view or the overview.
        ' </summary>
        ' <value>The view.</value>
        Public Property View() As GoView Implements IGoPartInfoRenderer.View
            Get
                Return myView
            End Get
            Set(ByVal value As GoView)
                ' Nothing is ignored, so View is never Nothing after construction.
                If Not value Is Nothing Then
                    myView = value
                End If
            End Set
        End Property
        Private myView As GoView

        '
        ' Gets or sets the context click default.
        ' </summary>
        ' <value>The context click default.</value>
        Public Property ContextClickDefault() As String
            Get
                Return myContextClickDefault
            End Get
            Set(ByVal value As String)
                myContextClickDefault = value
            End Set
        End Property
        Private myContextClickDefault As String

        '
        ' Gets or sets a value indicating whether [context menus].
        ' </summary>
        ' <value><c>true</c> if [context menus]; otherwise, <c>false</c>.</value>
        Public Overridable Property ContextMenus() As Boolean Implements IGoPartInfoRenderer.ContextMenus
            Get
                Return myContextMenus
            End Get
            Set(ByVal value As Boolean)
                myContextMenus = value
            End Set
        End Property

        '
        ' Gets or sets a value indicating whether [cursors].
        ' </summary>
        ' <value><c>true</c> if [cursors]; otherwise, <c>false</c>.</value>
        Public Overridable Property Cursors() As Boolean Implements IGoPartInfoRenderer.Cursors
            Get
                Return myCursors
            End Get
            Set(ByVal value As Boolean)
                myCursors = value
            End Set
        End Property
        '
        ' Gets or sets the default context menu for the view.
        ' </summary>
        ' <value>The default context menu.</value>
        Public Overridable Property DefaultContextMenu() As GoContextMenu Implements IGoPartInfoRenderer.DefaultContextMenu
            Get
                Return myDefaultContextMenu
            End Get
            Set(ByVal value As GoContextMenu)
                myDefaultContextMenu = value
            End Set
        End Property
        Private myDefaultContextMenu As GoContextMenu

        '
        ' Gets or sets the double click default.
        ' </summary>
        ' <value>The double click default.</value>
        Public Property DoubleClickDefault() As String
            Get
                Return myDoubleClickDefault
            End Get
            Set(ByVal value As String)
                myDoubleClickDefault = value
            End Set
        End Property
        Private myDoubleClickDefault As String

        '
        ' Gets or sets the labeled node context click.
        ' </summary>
        ' <value>The labeled node context click.</value>
        Public Property LabeledNodeContextClick() As String
            Get
                Return myLabeledNodeContextClick
            End Get
            Set(ByVal value As String)
                myLabeledNodeContextClick = value
            End Set
        End Property
        Private myLabeledNodeContextClick As String

        '
        ' Gets or sets the labeled node double click.
        ' </summary>
        ' <value>The labeled node double click.</value>
        Public Property LabeledNodeDoubleClick() As String
            Get
                Return myLabeledNodeDoubleClick
            End Get
            Set(ByVal value As String)
                myLabeledNodeDoubleClick = value
            End Set
        End Property
        Private myLabeledNodeDoubleClick As String

        '
        ' Gets or sets the labeled node single click.
        ' </summary>
        ' <value>The labeled node single click.</value>
        Public Property LabeledNodeSingleClick() As String
            Get
                Return myLabeledNodeSingleClick
            End Get
            Set(ByVal value As String)
                myLabeledNodeSingleClick = value
            End Set
        End Property
        Private myLabeledNodeSingleClick As String

        '
        ' Gets or sets the no click.
        ' </summary>
        ' <value>The no click.</value>
        Public Property NoClick() As String
            Get
                Return myNoClick
            End Get
            Set(ByVal value As String)
                myNoClick = value
            End Set
        End Property
        Private myNoClick As String

        '
        ' Gets or sets a value indicating whether [part infos].
        ' </summary>
        ' <value><c>true</c> if [part infos]; otherwise, <c>false</c>.</value>
        Public Overridable Property PartInfos() As Boolean Implements IGoPartInfoRenderer.PartInfos
            Get
                Return myPartInfos
            End Get
            Set(ByVal value As Boolean)
                myPartInfos = value
            End Set
        End Property
        '
        ' Gets or sets a value indicating whether [part infos if label not editable].
        ' Allows the part info to be displayed for the labeled node; otherwise, false.
        ' </summary>
        ' <value><c>true</c> if [part infos if label not editable]; otherwise, <c>false</c>.</value>
        Public Overridable Property PartInfosIfLabelNotEditable() As Boolean Implements IGoPartInfoRenderer.PartInfosIfLabelNotEditable
            Get
                Return myPartInfosIfLabelNotEditable
            End Get
            Set(ByVal value As Boolean)
                myPartInfosIfLabelNotEditable = value
            End Set
        End Property

        '
        ' Gets or sets the single click default.
        ' </summary>
        ' <value>The single click default.</value>
        Public Property SingleClickDefault() As String
            Get
                Return mySingleClickDefault
            End Get
            Set(ByVal value As String)
                mySingleClickDefault = value
            End Set
        End Property
        Private mySingleClickDefault As String

        '
        ' Gets or sets a value indicating whether [tool tips].
        ' </summary>
        ' <value><c>true</c> if [tool tips]; otherwise, <c>false</c>.</value>
        Public Overridable Property ToolTips() As Boolean
            Get
                Return myToolTips
            End Get
            Set(ByVal value As Boolean)
                myToolTips = value
            End Set
        End Property



#End Region

#Region "Methods"
        '
        ' Adds the context menu.
        ' This adds a context menu for a certain region of the view
        '   It is only used if the view contains multiple context menus
        '   for objects.
        ' </summary>
        ' <param name="obj">The obj.</param>
        Protected Overridable Sub AddContextMenu(ByVal obj As GoObject)
            Dim m As GoContextMenu = obj.GetContextMenu(Me.View)
            If Not m Is Nothing Then

                ' Each distinct menu is numbered by the count of menus seen before it: the first
                ' is "0", the second "1". A menu met again reuses its number, so many regions can
                ' share one definition.
                Dim s As String = TryCast(Me.myContextMenuDefs(m), String)
                If s Is Nothing Then
                    s = Me.myContextMenuDefs.Count.ToString(CultureInfo.InvariantCulture)
                    Me.myContextMenuDefs(m) = s
                End If

                Dim link As GoLabeledLink
                Dim stroke As GoStroke = TryCast(obj, GoStroke)
                ' A stroke is entered with its path so hits follow the line. A labeled link is
                ' split into its children: strokes by path, labels and other parts by bounds.
                ' Anything else is entered by its bounds.
                If Not stroke Is Nothing Then
                    ' Handle single GoStroke
                    Me.AddSearchArrayEntry(stroke, s)
                ElseIf TypeOf obj Is GoLabeledLink Then
                    ' handle GoLabeledLink object
                    link = CType(obj, GoLabeledLink)
                    Dim bottom As GoObject
                    For Each bottom In link.Backwards
                        Dim bottomStroke As GoStroke = TryCast(bottom, GoStroke)
                        If Not bottomStroke Is Nothing Then
                            Me.AddSearchArrayEntry(bottomStroke, s)
                        Else
                            Me.AddSearchArrayEntry(bottom.Bounds, s)
                        End If
                    Next bottom
                Else
                    ' Handle single Rectangle
                    Me.AddSearchArrayEntry(obj.Bounds, s)
                End If
            End If
        End Sub

        '
        ' Adds the context menus for objects.
        ' </summary>
        ' <param name="obj">The obj.</param>
        ' <param name="disprect">The disprect.</param>
        Private Sub AddContextMenusForObjects(ByVal obj As GoObject, ByVal disprect As Rectangle)
            ' Hidden objects are skipped together with all their children. So are objects whose
            ' view-space bounds miss the display rectangle; such a group is not descended into.
            If Not obj.CanView Then
                Return
            End If

            Dim objRect As Rectangle = Me.View.ConvertDocToView(obj.Bounds)
            If Not disprect.IntersectsWith(objRect) Then
                Return
            End If

            ' Children are entered ahead of their group, so their entries precede the group's own
            ' bounds in the array.
            Dim group As GoGroup = TryCast(obj, GoGroup)
            If Not group Is Nothing Then
                Dim child As GoObject
                For Each child In group.Backwards
                    Me.AddContextMenusForObjects(child, disprect)
                Next child
            End If

            Me.AddContextMenu(obj)
        End Sub
        '
        ' Adds the cursor.
        ' Generates a cursor for a certain region of the view
        ' </summary>
        ' <param name="obj">The obj.</param>
        Protected Overridable Sub AddCursor(ByVal obj As GoObject)
            Dim name As String = obj.GetCursorName(Me.View)
            If name Is Nothing Then
                Return
            End If
            name = Me.View.StandardizeCursorName(name)

            ' An object no bigger than a resize handle gets an entry only if it is the object
            ' picked at its own centre. Otherwise it gets nothing.
            If obj.Width <= Me.View.ResizeHandleSize.Width AndAlso obj.Height <= Me.View.ResizeHandleSize.Height Then
                If Not Me.View.PickObject(True, True, obj.Center, False) Is obj Then
                    Return
                End If
                Me.AddSearchArrayEntry(obj.Bounds, name)
                Return
            End If

            ' The centre and the four corners, each inset by one document unit, are probed for the
            ' object picked there. Each distinct other object found gets an empty-cursor entry
            ' ahead of this object's named entry. A probe that repeats an earlier result is not
            ' entered twice.
            Dim atCenter As GoObject = Me.View.PickObject(True, True, obj.Center, False)
            Dim atTopLeft As GoObject = Me.View.PickObject(True, True, New PointF(obj.Left + 1, obj.Top + 1), False)
            Dim atTopRight As GoObject = Me.View.PickObject(True, True, New PointF(obj.Left + obj.Width - 1, obj.Top + 1), False)
            Dim atBottomRight As GoObject = Me.View.PickObject(True, True, New PointF(obj.Left + obj.Width - 1, obj.Top + obj.Height - 1), False)
            Dim atBottomLeft As GoObject = Me.View.PickObject(True, True, New PointF(obj.Left + 1, obj.Top + obj.Height - 1), False)
            If (Not atCenter Is Nothing) AndAlso Not atCenter Is obj Then
                Me.AddSearchArrayEntry(Me.View.ConvertDocToView(atCenter.Bounds), "")
            End If
            If (Not atTopLeft Is Nothing) AndAlso Not atTopLeft Is obj AndAlso Not atTopLeft Is atCenter Then
                Me.AddSearchArrayEntry(Me.View.ConvertDocToView(atTopLeft.Bounds), "")
            End If
            If (Not atTopRight Is Nothing) AndAlso Not atTopRight Is obj AndAlso Not atTopRight Is atTopLeft AndAlso Not atTopRight Is atCenter Then
                Me.AddSearchArrayEntry(Me.View.ConvertDocToView(atTopRight.Bounds), "")
            End If
            If (Not atBottomRight Is Nothing) AndAlso Not atBottomRight Is obj AndAlso Not atBottomRight Is atTopRight AndAlso Not atBottomRight Is atTopLeft AndAlso Not atBottomRight Is atCenter Then
                Me.AddSearchArrayEntry(Me.View.ConvertDocToView(atBottomRight.Bounds), "")
            End If
            If (Not atBottomLeft Is Nothing) AndAlso Not atBottomLeft Is obj AndAlso Not atBottomLeft Is atBottomRight AndAlso Not atBottomLeft Is atTopRight AndAlso Not atBottomLeft Is atTopLeft AndAlso Not atBottomLeft Is atCenter Then
                Me.AddSearchArrayEntry(Me.View.ConvertDocToView(atBottomLeft.Bounds), "")
            End If
            ' The empty string means no cursor. It differs from Nothing, which returns early above
            ' and writes nothing.
            Me.AddSearchArrayEntry(obj.Bounds, name)
        End Sub

        '
        ' Adds the cursors for objects.
        ' </summary>
        ' <param name="obj">The obj.</param>
        ' <param name="disprect">The disprect.</param>
        Private Sub AddCursorsForObjects(ByVal obj As GoObject, ByVal disprect As Rectangle)
            If Not obj.CanView Then
                Return
            End If

            Dim objRect As Rectangle = Me.View.ConvertDocToView(obj.Bounds)
            If Not disprect.IntersectsWith(objRect) Then
                Return
            End If

            Dim group As GoGroup = TryCast(obj, GoGroup)
            If Not group Is Nothing Then
                For Each child As GoObject In group.Backwards
                    Me.AddCursorsForObjects(child, disprect)
                Next child
            End If


            Me.AddCursor(obj)
        End Sub


        ' Generate a cursor, context menu, copy bubble or tool tip for a certain region
        ' of the view.  Part of the InfoRenderer interface.
        '
        ' Adds the part info.
        ' </summary>
        ' <param name="obj">The obj.</param>
        Public Overridable Sub AddPartInfo(ByVal obj As GoObject)
            If obj Is Nothing Then
                Return
            End If
            ' try all possibilities
            Dim info As GoPartInfo = obj.GetPartInfo(Me.View, Me)
            Me.AssociatePartInfo(obj, info)
        End Sub
        '
        ' Adds the part infos for objects.
        ' </summary>
        Private Sub AddPartInfosForObjects(ByVal obj As GoObject, ByVal disprect As Rectangle)
            If Not obj.CanView Then
                Return
            End If

            Dim objRect As Rectangle = Me.View.ConvertDocToView(obj.Bounds)
            If Not disprect.IntersectsWith(objRect) Then
                Return
            End If

            ' Part infos descend only into subgraphs. Children of any other group get no entries
            ' of their own; only the group's own info is added.
            Dim group As GoSubGraphBase = TryCast(obj, GoSubGraphBase)
            Dim child As GoObject
            If Not group Is Nothing Then
                For Each child In group.Backwards
                    Me.AddPartInfosForObjects(child, disprect)
                Next child
            End If

            Me.AddPartInfo(obj)
        End Sub

        '
        ' Adds an entry to the search data that identifies a line and associates
        '   it with a cursor or tooltip
        ' The caller should add ","
        ' </summary>
        ' <param name="stroke">The stroke.</param>
        ' <param name="v">The v.</param>
        Protected Overridable Sub AddSearchArrayEntry(ByVal stroke As GoStroke, ByVal v As String)
            Dim b As StringBuilder = Me.mySearchArrayBuffer
            ' Records share one flat array. The comma separates this record from the previous one,
            ' and the first record has none.
            If b.Length > 0 Then
                b.Append(",")
            End If

            ' A line break is added once more than 100 characters have been written since the last
            ' one. It comes after the comma, so the JavaScript array literal stays valid.
            If b.Length - Me.myLastSearchArrayLength > 100 Then
                ' Generate a return to file develop so we can look at data
                Me.myLastSearchArrayLength = b.Length
                b.Append(Environment.NewLine)
            End If

            ' Stroke record: 1, value, x, y, width, height, hit width, bezier flag, point count,
            ' 0, then the points. The value comes second here but last in a rectangle record.
            b.Append("1,")

            ' Nothing is written as a bare null. Other values are quoted through SQuote.
            If Not v Is Nothing Then
                b.Append(GoPartInfo.SQuote(v))
            Else
                b.Append("null")
            End If

            Dim viewRect As Rectangle = Me.View.ConvertDocToView(stroke.Bounds)
            b.Append(","c)
            b.Append(viewRect.X)
            b.Append(","c)
            b.Append(viewRect.Y)
            b.Append(","c)
            b.Append(viewRect.Width)
            b.Append(","c)
            b.Append(viewRect.Height)
            b.Append(","c)

            ' Pen width is at least 0.1 and a negative pick margin counts as 0. The sum is scaled
            ' to view pixels. Example: pen 2, margin 3, DocScale 0.5 gives 2.5, truncated to 2.
            ' The written value is never below 1.
            Dim width As Single = Math.Max(stroke.PenWidth, 0.1F) + Math.Max(stroke.PickMargin, 0.0F)
            width *= Me.View.DocScale

            b.Append(Math.Max(1, CInt(Math.Truncate(width))))
            b.Append(","c)

            If stroke.Style = GoStrokeStyle.Bezier Then
                b.Append("1,")
            Else
                b.Append("0,")
            End If
            ' The point count must match the number of x,y pairs that follow the fixed 0. Each
            ' pair is converted to view coordinates.
            b.Append(stroke.PointsCount)
            b.Append(",0")

            Dim i As Integer
            For i = 0 To stroke.PointsCount - 1
                Dim p As PointF = stroke.GetPoint(i)
                Dim p2 As Point = Me.View.ConvertDocToView(p)
                b.Append(","c)
                b.Append(p2.X)
                b.Append(","c)
                b.Append(p2.Y)
            Next i
        End Sub
        '
        ' Adds an entry to the search data which identifies a region and associates
        '   it with a cursor, tooltip or context menu.
        ' The caller should add ","
        ' </summary>
        ' <param name="r">The r.</param>
        ' <param name="v">The v.</param>
        Protected Overridable Sub AddSearchArrayEntry(ByVal r As Rectangle, ByVal v As String)
            Dim b As StringBuilder = Me.mySearchArrayBuffer
            If b.Length > 0 Then
                b.Append(",")
            End If

            If b.Length - Me.myLastSearchArrayLength > 100 Then
                ' Generate a return to file develop so we can look at data
                Me.myLastSearchArrayLength = b.Length
                b.Append(Environment.NewLine)
            End If

            ' Rectangle record: 0, x, y, width, height, value. The rectangle must already be in
            ' view coordinates; document-space bounds go through the RectangleF overload.
            b.Append("0,")
            b.Append(r.X)
            b.Append(","c)
            b.Append(r.Y)
            b.Append(","c)
            b.Append(r.Width)
            b.Append(","c)
            b.Append(r.Height)
            b.Append(","c)

            If Not v Is Nothing Then
                b.Append(GoPartInfo.SQuote(v))
            Else
                b.Append("null")
            End If
        End Sub
        '
        ' Adds an entry to the search data which identifies a region and associates
        '   it with a cursor, tooltip or context menu.
        ' The caller should add ","
        ' </summary>
        ' <param name="r">The r.</param>
        ' <param name="v">The v.</param>
        Protected Sub AddSearchArrayEntry(ByVal r As RectangleF, ByVal v As String)
            ' Converts document-space bounds to view space before writing. Object Bounds reach the
            ' entry writer through this overload.
            Dim r2 As Rectangle = Me.View.ConvertDocToView(r)
            Me.AddSearchArrayEntry(r2, v)
        End Sub

        '
        ' Adds the tool tip.
        ' </summary>
        ' <param name="obj">The obj.</param>
        Protected Overridable Sub AddToolTip(ByVal obj As GoObject)
            Dim s As String = obj.GetToolTip(Me.View)
            If s Is Nothing Then
                Return
            End If

            ' Uses the same dispatch as context menus, so a tooltip covers exactly the areas a
            ' menu would.
            Dim stroke As GoStroke = TryCast(obj, GoStroke)
            If Not stroke Is Nothing Then
                ' Handle lines and links
                Me.AddSearchArrayEntry(stroke, s)
            ElseIf TypeOf obj Is GoLabeledLink Then
                ' handle GoLabeledLink object
                Dim link As GoLabeledLink = CType(obj, GoLabeledLink)
                For Each bottom As GoObject In link.Backwards
                    Dim bottomStroke As GoStroke = TryCast(bottom, GoStroke)
                    If Not bottomStroke Is Nothing Then
                        Me.AddSearchArrayEntry(bottomStroke, s)
                    Else
                        Me.AddSearchArrayEntry(bottom.Bounds, s)
                    End If
                Next bottom
            Else
                Me.AddSearchArrayEntry(obj.Bounds, s)
            End If
        End Sub

        '
        ' Adds the tool tips for objects.
        ' </summary>
        ' <param name="obj">The obj.</param>
        ' <param name="disprect">The disprect.</param>
        Private Sub AddToolTipsForObjects(ByVal obj As GoObject, ByVal disprect As Rectangle)
            If Not obj.CanView Then
                Return
            End If

            Dim objRect As Rectangle = Me.View.ConvertDocToView(obj.Bounds)
            If Not disprect.IntersectsWith(objRect) Then
                Return
            End If

            Dim group As GoGroup = TryCast(obj, GoGroup)
            If Not group Is Nothing Then
                For Each child As GoObject In group.Backwards
                    Me.AddToolTipsForObjects(child, disprect)
                Next child
            End If

            Me.AddToolTip(obj)
        End Sub

        ' Assoicate a part info with a gojs object.  Each distinct object association is assigned a
        '  number, which is as an index into the infos array at runtime.
        '
        '
        ' Associates the part info.
        ' </summary>
        ' <param name="obj">The obj.</param>
        ' <param name="info">The info.</param>
        Public Overridable Sub AssociatePartInfo(ByVal obj As GoObject, ByVal info As GoPartInfo)
            ' Objects returning no part info add nothing, so AddPartInfo may pass a Nothing info.
            If obj Is Nothing OrElse info Is Nothing Then
                Return
            End If

            ' Numbering works as for context menus: the count at first sight, reused for an equal
            ' key. The number becomes the index into the InfoDefs array written later.
            Dim s As String = TryCast(Me.myPartInfoDefs(info), String)
            If s Is Nothing Then
                s = Me.myPartInfoDefs.Count.ToString(CultureInfo.InvariantCulture)
                Me.myPartInfoDefs(info) = s
            End If

            Dim stroke As GoStroke = TryCast(obj, GoStroke)
            If Not stroke Is Nothing Then
                ' Handle lines and links
                Me.AddSearchArrayEntry(stroke, s)
            ElseIf TypeOf obj Is GoLabeledLink Then
                ' handle GoLabeledLink object
                Dim link As GoLabeledLink = CType(obj, GoLabeledLink)
                For Each bottom As GoObject In link.Backwards
                    Dim bottomStroke As GoStroke = TryCast(bottom, GoStroke)
                    If Not bottomStroke Is Nothing Then
                        Me.AddSearchArrayEntry(bottomStroke, s)
                    Else
                        Me.AddSearchArrayEntry(bottom.Bounds, s)
                    End If
                Next bottom
            Else
                Me.AddSearchArrayEntry(obj.Bounds, s)

            End If
        End Sub
        '
        ' Builds the context menu search array.
        ' </summary>
        Protected Overridable Sub BuildContextMenuSearchArray()
            Dim disprect As Rectangle = Me.View.DisplayRectangle

            Dim layer As GoLayer
            For Each layer In Me.View.Layers.Backwards
                ' Context menus and part infos come only from document layers. Cursors and
                ' tooltips also include other viewable layers.
                If layer.CanViewObjects AndAlso layer.IsInDocument Then
                    Dim obj As GoObject
                    For Each obj In layer.Backwards
                        Me.AddContextMenusForObjects(obj, disprect)
                    Next obj
                End If
            Next layer
        End Sub
        '
        ' Builds the cursor search array.
        ' </summary>
        Protected Overridable Sub BuildCursorSearchArray()
            Dim disprect As Rectangle = Me.View.DisplayRectangle

            Dim layer As GoLayer
            For Each layer In Me.View.Layers.Backwards
                If layer.CanViewObjects Then
                    Dim obj As GoObject
                    For Each obj In layer.Backwards
                        Me.AddCursorsForObjects(obj, disprect)
                    Next obj
                End If
            Next layer
        End Sub
        '
        ' Builds the default context menu.
        ' </summary>
        Private Sub BuildDefaultContextMenu(ByVal m As GoContextMenu)
            If m Is Nothing Then
                Return
            End If

            ' Registers the default menu so it gets a number and a definition even if no object
            ' uses it. No search entry is written.
            Dim s As String = TryCast(Me.myContextMenuDefs(m), String)
            If s Is Nothing Then
                s = Me.myContextMenuDefs.Count.ToString(CultureInfo.InvariantCulture)
                Me.myContextMenuDefs(m) = s
            End If
        End Sub
        '
        ' Builds the part info search array.
        ' </summary>
        Protected Overridable Sub BuildPartInfoSearchArray()
            Dim disprect As Rectangle = Me.View.DisplayRectangle

            Dim layer As GoLayer
            For Each layer In Me.View.Layers.Backwards
                If layer.CanViewObjects AndAlso layer.IsInDocument Then
                    Dim obj As GoObject
                    For Each obj In layer.Backwards
                        Me.AddPartInfosForObjects(obj, disprect)
                    Next obj
                End If
            Next layer
        End Sub
        '
        ' Builds the scroll margin tool tip search array.
        ' </summary>
        Protected Overridable Sub BuildScrollMarginToolTipSearchArray()
            ' The four flags gate the S, N, E and W margins below. The vertical ones also need
            ' vertical scroll buttons shown, the horizontal ones horizontal buttons.
            Dim scrollable As Boolean = Me.View.CanScroll(True, True) AndAlso Me.View.ShowsVerticalScrollButtons
            Dim scrollable2 As Boolean = Me.View.CanScroll(False, True) AndAlso Me.View.ShowsVerticalScrollButtons
            Dim scrollable3 As Boolean = Me.View.CanScroll(True, False) AndAlso Me.View.ShowsHorizontalScrollButtons
            Dim scrollable4 As Boolean = Me.View.CanScroll(False, False) AndAlso Me.View.ShowsHorizontalScrollButtons
            Dim viewWidth As Integer = CInt(Math.Truncate(Me.View.Width.Value))
            Dim viewHeight As Integer = CInt(Math.Truncate(Me.View.Height.Value))
            Dim marginSize As Size = Me.View.ScrollMarginSize
            Dim marginWidth As Integer = marginSize.Width
            Dim marginHeight As Integer = Me.View.ScrollMarginSize.Height
            ' A disabled view gets no margin tooltips at all.
            If Not Me.View.Enabled Then
                Return
            End If

            Dim culture As CultureInfo = CultureInfo.CurrentCulture
            Dim scrollMarginToolTip As String = Me.View.ScrollMarginToolTip
            ' Corners appear only when both adjacent edges scroll. Edges span between the corners.
            ' Example: width 400, margin width 16 gives a north strip at x 16, width 368.
            If scrollable4 AndAlso scrollable2 Then
                ' ScrollMarginToolTip is a format string, with {0} replaced by the direction code.
                ' It is formatted with the current culture.
                Me.AddSearchArrayEntry(New Rectangle(0, 0, marginWidth, marginHeight), String.Format(culture, scrollMarginToolTip, New Object(0) {"NW"}))
            End If
            If scrollable2 Then
                Me.AddSearchArrayEntry(New Rectangle(marginWidth, 0, viewWidth - marginWidth - marginWidth, marginHeight), String.Format(culture, scrollMarginToolTip, New Object(0) {"N"}))
            End If
            If scrollable3 AndAlso scrollable2 Then
                Me.AddSearchArrayEntry(New Rectangle(viewWidth - marginWidth, 0, marginWidth, marginHeight), String.Format(culture, scrollMarginToolTip, New Object(0) {"NE"}))
            End If
            If scrollable4 Then
                Me.AddSearchArrayEntry(New Rectangle(0, marginHeight, marginWidth, viewHeight - marginHeight - marginHeight), String.Format(culture, scrollMarginToolTip, New Object(0) {"W"}))
            End If
            If scrollable3 Then
                Me.AddSearchArrayEntry(New Rectangle(viewWidth - marginWidth, marginHeight, marginWidth, viewHeight - marginHeight - marginHeight), String.Format(culture, scrollMarginToolTip, New Object(0) {"E"}))
            End If
            If scrollable4 AndAlso scrollable Then
                Me.AddSearchArrayEntry(New Rectangle(0, viewHeight - marginHeight, marginWidth, marginHeight), String.Format(culture, scrollMarginToolTip, New Object(0) {"SW"}))
            End If
            If scrollable Then
                Me.AddSearchArrayEntry(New Rectangle(marginWidth, viewHeight - marginHeight, viewWidth - marginWidth - marginWidth, marginHeight), String.Format(culture, scrollMarginToolTip, New Object(0) {"S"}))
            End If
            If scrollable3 AndAlso scrollable Then
                Me.AddSearchArrayEntry(New Rectangle(viewWidth - marginWidth, viewHeight - marginHeight, marginWidth, marginHeight), String.Format(culture, scrollMarginToolTip, New Object(0) {"SE"}))
            End If
        End Sub
        '
        ' Builds the tool tip search array.
        ' </summary>
        Protected Overridable Sub BuildToolTipSearchArray()
            ' first check for scroll margins
            Me.BuildScrollMarginToolTipSearchArray()

            ' now check for tooltips for all of the objects
            Dim disprect As Rectangle = Me.View.DisplayRectangle

            Dim layer As GoLayer
            For Each layer In Me.View.Layers.Backwards
                If layer.CanViewObjects Then
                    Dim obj As GoObject
                    For Each obj In layer.Backwards
                        Me.AddToolTipsForObjects(obj, disprect)
                    Next obj
                End If
            Next layer
        End Sub
        '
        ' Creates the part info.
        ' </summary>
        ' <returns></returns>
        Public Overridable Function CreatePartInfo() As GoPartInfo
            Return New GoPartInfo(Me)
        End Function

#Region "Render methods used"
        '
        ' Generates the context menu array def.
        ' </summary>
        ' <returns></returns>
        Private Function GenerateContextMenuArrayDef() As String
            ' All four arrays share one buffer, so each generator must reset it and the line-break
            ' counter before building.
            Me.mySearchArrayBuffer = New StringBuilder
            Me.myLastSearchArrayLength = 0
            ' The definition tables are not serialized. They are Nothing after deserialization and
            ' are created here.
            If Me.myContextMenuDefs Is Nothing Then
                Me.myContextMenuDefs = New Hashtable
            Else
                ' always start over; order may be important
                Me.myContextMenuDefs.Clear()
            End If

            Me.BuildContextMenuSearchArray()

            ' Object menus are numbered first. The default menu then takes the next free number,
            ' or keeps the one already given.
            Dim m As GoContextMenu = Me.GetDefaultContextMenu
            Me.BuildDefaultContextMenu(m)

            ' The definitions and default are generated only after both builds have filled the
            ' table.
            Return _
                Me.GenerateContextMenuArrayRef & " = new Array(" & _
                Me.mySearchArrayBuffer.ToString & ");" & ControlChars.Lf & _
                Me.GenerateContextMenuDefinitions & _
                Me.GenerateDefaultContextMenu(m)
        End Function
        '
        ' Generates the context menu array ref.
        ' </summary>
        ' <returns></returns>
        Public Overridable Function GenerateContextMenuArrayRef() As String
            Return Me.GenerateViewRef & ".Menus"
        End Function
        '
        ' Generates the context menu definitions.
        ' Printing of numbers and colors are all independent of UI culture.
        ' </summary>
        ' <returns></returns>
        Private Function GenerateContextMenuDefinitions() As String
            ' go_ is a temporary alias for the definitions array and is reset to null at the end.
            ' Each entry is assigned by its explicit index, so Hashtable enumeration order does
            ' not matter.
            Dim s As String = "go_=" & Me.GenerateViewRef & ".MenuDefs = new Array();" & ControlChars.Lf
            For Each ent As DictionaryEntry In Me.myContextMenuDefs
                s = s & "go_[" & CStr(ent.Value) & "]=" & DirectCast(ent.Key, GoContextMenu).ToString() & ";" & ControlChars.Lf
            Next ent

            Return s & "go_=null;" & ControlChars.Lf
        End Function
        '
        ' Generates the cursor array def.
        ' </summary>
        ' <returns></returns>
        Private Function GenerateCursorArrayDef() As String
            Me.mySearchArrayBuffer = New StringBuilder
            Me.myLastSearchArrayLength = 0
            Me.BuildCursorSearchArray()
            Return Me.GenerateCursorArrayRef & " = new Array(" & Me.mySearchArrayBuffer.ToString & ");" & ControlChars.Lf
        End Function

        '
        ' Generates the cursor array ref.
        ' </summary>
        ' <returns></returns>
        Public Overridable Function GenerateCursorArrayRef() As String
            Return Me.GenerateViewRef & ".Cursors"
        End Function
        '
        ' Generates the default click actions.
        ' </summary>
        ' <returns></returns>
        Private Function GenerateDefaultClicks() As String
            Dim text As String = ""
            Dim s As String = Me.NoClick
            ' Nothing and the empty string both emit null.
            Select Case s
                Case Nothing, ""
                    text &= Me.GenerateViewRef & ".NoClick = null;" & ControlChars.Lf
                Case Else
                    text &= Me.GenerateViewRef & ".NoClick = " & GoPartInfo.SQuote(s) & ";" & ControlChars.Lf
            End Select

            s = Me.SingleClickDefault
            Select Case s
                Case Nothing, ""
                    text &= Me.GenerateViewRef & ".SingleClickDefault = null;" & ControlChars.Lf
                Case Else
                    text &= Me.GenerateViewRef & ".SingleClickDefault = " & GoPartInfo.SQuote(s) & ";" & ControlChars.Lf
            End Select

            s = Me.DoubleClickDefault
            Select Case s
                Case Nothing, ""
                    text &= Me.GenerateViewRef & ".DoubleClickDefault = null;" & ControlChars.Lf
                Case Else
                    text &= Me.GenerateViewRef & ".DoubleClickDefault = " & GoPartInfo.SQuote(s) & ";" & ControlChars.Lf
            End Select

            s = Me.ContextClickDefault
            Select Case s
                Case Nothing, ""
                    Return text & Me.GenerateViewRef & ".ContextClickDefault = null;" & ControlChars.Lf
                Case Else
                    Return text & Me.GenerateViewRef & ".ContextClickDefault = " & GoPartInfo.SQuote(s) & ";" & ControlChars.Lf
            End Select
        End Function
        '
        ' Generates the default context menu.
        ' </summary>
        ' <param name="m">The m.</param>
        ' <returns></returns>
        Private Function GenerateDefaultContextMenu(ByVal m As GoContextMenu) As String
            Dim s As String = Nothing
            If Not m Is Nothing Then
                ' Numbers are digits only, so they are quoted without escaping. Without a default
                ' menu the value is the empty string.
                s = CStr(Me.myContextMenuDefs(m))
            End If

            If s Is Nothing Then
                s = ""
            End If
            Return Me.GenerateViewRef & ".MenuDefault = '" & s & "';" & ControlChars.Lf
        End Function
        '
        ' Generates the part info array def.
        ' </summary>
        ' <returns></returns>
        Private Function GeneratePartInfoArrayDef() As String
            Me.mySearchArrayBuffer = New StringBuilder
            Me.myLastSearchArrayLength = 0
            If Me.myPartInfoDefs Is Nothing Then
                Me.myPartInfoDefs = New Hashtable
            Else
                ' always start over; order may be important
                Me.myPartInfoDefs.Clear()
            End If

            Me.BuildPartInfoSearchArray()

            ' Default click actions are written only as part of the part-info output. When
            ' PartInfos is off they are not emitted.
            Return _
                Me.GeneratePartInfoArrayRef & " = new Array(" & _
                    Me.mySearchArrayBuffer.ToString & ");" & ControlChars.Lf & _
                Me.GeneratePartInfoDefinitions & _
                Me.GenerateDefaultClicks
        End Function
        '
        ' Generates the part info array ref.
        ' </summary>
        ' <returns></returns>
        Public Overridable Function GeneratePartInfoArrayRef() As String
            Return Me.GenerateViewRef & ".Infos"
        End Function
        '
        ' Generates the part info definitions.
        ' Printing of numbers and colors are all independent of UI culture.
        ' </summary>
        ' <returns></returns>
        Private Function GeneratePartInfoDefinitions() As String
            Dim s As String = "go_=" & Me.GenerateViewRef & ".InfoDefs = new Array();" & ControlChars.Lf
            For Each ent As DictionaryEntry In Me.myPartInfoDefs
                s = s & "go_[" & CStr(ent.Value) & "]=" & DirectCast(ent.Key, GoPartInfo).ToString() & ";" & ControlChars.Lf
            Next ent

            Return s & "go_=null;" & ControlChars.Lf
        End Function
        '
        ' Generates the tool tip array def.
        ' </summary>
        ' <returns></returns>
        Private Function GenerateToolTipArrayDef() As String
            Me.mySearchArrayBuffer = New StringBuilder
            Me.myLastSearchArrayLength = 0
            Me.BuildToolTipSearchArray()

            ' Scroll-margin entries are built before object tooltips and so come first in the
            ' array. ToolTipDefault is always written.
            Return _
                Me.GenerateToolTipArrayRef & " = new Array(" & _
                Me.mySearchArrayBuffer.ToString & ");" & ControlChars.Lf & _
                Me.GenerateViewRef & ".ToolTipDefault = " & GoPartInfo.SQuote(Me.View.ToolTipText) & ";" & ControlChars.Lf
        End Function
        '
        ' Generates the tool tip array ref.
        ' </summary>
        ' <returns></returns>
        Public Overridable Function GenerateToolTipArrayRef() As String
            Return Me.GenerateViewRef & ".ToolTips"
        End Function
        '
        ' Generates the view ref.
        ' </summary>
        ' <returns></returns>
        Public Overridable Function GenerateViewRef() As String
            ' Every script name derives from this. For example, a SafeID of "Diagram1" gives
            ' goview_Diagram1, goview_Diagram1.Cursors and so on.
            Return "goview_" & Me.View.SafeID
        End Function
#End Region

        '
        ' Gets the default context menu.
        ' </summary>
        ' <returns></returns>
        Public Overridable Function GetDefaultContextMenu() As GoContextMenu
            Return Me.DefaultContextMenu
        End Function
        '
        ' Gets the label.
        ' </summary>
        ' <param name="obj">The obj.</param>
        ' <param name="checklink">if set to <c>true</c> [checklink].</param>
        ' <returns></returns>
        Private Function GetLabel(ByVal obj As GoObject, ByVal checklink As Boolean) As GoText
            ' A labeled node's own label is preferred. When PartInfosIfLabelNotEditable is False,
            ' only editable text counts.
            Dim labeled As IGoLabeledNode = TryCast(obj, IGoLabeledNode)
            If Not labeled Is Nothing AndAlso Not labeled.Label Is Nothing Then
                If Me.PartInfosIfLabelNotEditable OrElse labeled.Label.CanEdit() Then
                    Return labeled.Label
                End If
            End If
            If TypeOf obj Is GoText Then
                If Me.PartInfosIfLabelNotEditable OrElse obj.CanEdit() Then
                    Return CType(obj, GoText)
                End If
            End If
            ' A link's children are searched one level deep. The recursive call passes False, so a
            ' nested link is not descended into.
            If checklink AndAlso TypeOf obj Is GoLabeledLink Then
                Dim link As GoLabeledLink = CType(obj, GoLabeledLink)
                Dim temp As GoObject
                For Each temp In link
                    Dim text As GoText = Me.GetLabel(temp, False)
                    If Not text Is Nothing Then
                        Return text
                    End If
                Next temp
            End If
            Return Nothing
        End Function
        '
        ' Gets the standard part info.
        ' </summary>
        ' <param name="obj">The obj.</param>
        ' <returns></returns>
        Public Overridable Function GetStandardPartInfo(ByVal obj As GoObject) As GoPartInfo
            If obj Is Nothing Then
                Return Nothing
            End If

            Dim text As GoText = Me.GetLabel(obj, True)
            If text Is Nothing Then
                ' no label no info
                Return Nothing
            End If

            Dim info As GoPartInfo = Me.CreatePartInfo
            Dim part As IGoIdentifiablePart = TryCast(obj, IGoIdentifiablePart)
            ' A PartID of -1 means no ID is set, and the info keeps its own.
            If Not part Is Nothing AndAlso part.PartID <> -1 Then
                info.ID = part.PartID.ToString(CultureInfo.InvariantCulture)
            End If

            If Not text Is Nothing Then
                info.Text = text.Text
                If text.Multiline Then
                    info("Multiline") = True
                End If
            End If

            ' Click handlers are added only when both the object and the view allow selection. A
            ' Nothing handler leaves the info's own value unchanged.
            If obj.CanSelect AndAlso Me.View.CanSelectObjects Then
                If Not Me.LabeledNodeSingleClick Is Nothing Then
                    info.SingleClick = Me.LabeledNodeSingleClick
                End If

                If Not Me.LabeledNodeDoubleClick Is Nothing Then
                    info.DoubleClick = Me.LabeledNodeDoubleClick
                End If

                If Not Me.LabeledNodeContextClick Is Nothing Then
                    info.ContextClick = Me.LabeledNodeContextClick
                End If
            End If

            Return info
        End Function
        '
        ' Handles the client request.
        ' </summary>
        ' <param name="evtargs">The evtargs.</param>
        ' <param name="parameters">The parameters.</param>
        Public Overridable Sub HandleClientRequest(ByVal evtargs As String, ByVal parameters As Hashtable)
        End Sub
        ' Provides a hook for resetting any data structures that need
        '   reinitialization when the view is reloaded completely.
        '
        ' Called when [updated].
        ' </summary>
        Public Overridable Sub OnUpdated()
        End Sub
#End Region

#Region "Used internally"

        '
        ' Renders this instance.
        ' </summary>
        ' <returns></returns>
        Public Overridable Function Render() As String
            Dim s As String = ""
            ' Each generator resets the shared buffer, so they run one after another and output is
            ' appended in this fixed order.
            If Me.Cursors Then
                s &= Me.GenerateCursorArrayDef
            End If

            If Me.ToolTips Then
                s &= Me.GenerateToolTipArrayDef
            End If

            If Me.ContextMenus Then
                s &= Me.GenerateContextMenuArrayDef
            End If

            If Me.PartInfos Then
                s &= Me.GeneratePartInfoArrayDef
            End If
            Return s
        End Function

        ' Render the diagram data
        '
        ' Renders the data.
        ' </summary>
        ' <param name="prerender">if set to <c>true</c> [prerender].</param>
        ' <returns></returns>
        Friend Function RenderData(ByVal prerender As Boolean) As String
            Dim s As String = Me.Render()
            ' Only the non-prerender path ends with the goAfterLoad call for this view.
            If Not prerender Then
                s &= "goAfterLoad('" & Me.View.SafeID & "',true);" & ControlChars.Lf
            End If
            Return s
        End Function
#End Region 'used internally

#Region "Internal variables"
        '
        ' Gets or sets the context menu defs.
        ' </summary>
        ' <value>The context menu defs.</value>
        <NonSerialized()> _
        Private myContextMenuDefs As Hashtable

        '
        ' Gets or sets the part info defs.
        ' </summary>
        ' <value>The part info defs.</value>
        <NonSerialized()> _
        Private myPartInfoDefs As Hashtable

        '
        ' Gets or sets the search array buffer.
        ' </summary>
        ' <value>The search array buffer.</value>
        <NonSerialized()> _
        Private mySearchArrayBuffer As StringBuilder
        '
        ' Gets or sets the last length of the search array.
        ' </summary>
        ' <value>The last length of the search array.</value>
        <NonSerialized()> _
        Private myLastSearchArrayLength As Integer
#End Region

    End Class

    ' This view data renderer is part of the support to
    ' the initial scheme for context menus and cursors on Overview.
    '
    ' Class GoOverviewDataRenderer
    ' </summary>
    <Serializable()> _
    Friend Class GoOverviewDataRenderer
        Inherits GoViewDataRenderer


#Region "Constructors"
        '
        ' Initializes a new instance of the <see cref="GoOverviewDataRenderer"/> class.
        ' </summary>
        ' <param name="view">The view.</param>
        Public Sub New(ByVal view As GoView)
            ' The overview renders only cursors and tooltips.
            MyBase.New(view)
            ' turn off context menus for overview
            Me.ContextMenus = False
            Me.PartInfos = False
        End Sub
#End Region

#Region "Methods"
        '
        ' Builds the cursor search array.
        ' </summary>
        Protected Overrides Sub BuildCursorSearchArray()
            ' The only cursor entries are for the overview rectangle. Objects in the overview get
            ' none.
            Dim ov As GoOverview = TryCast(Me.View, GoOverview)
            If ov Is Nothing Then
                Return
            End If

            Dim obj As GoObject = ov.OverviewRect
            If obj Is Nothing Then
                Return
            End If

            ' convert document coordinates to view coordinates
            Dim viewRect As Rectangle = Me.View.ConvertDocToView(obj.Bounds)
            ' The inner area is shrunk by one pixel on each side. Example: (10,10,100,60) becomes
            ' (11,11,98,58). It is entered with no cursor before the whole rectangle gets "move",
            ' leaving the one-pixel border with the move cursor.
            Dim inner As Rectangle = viewRect
            inner.Inflate(-1, -1)

            ' add inner area to pick no cursor
            Me.AddSearchArrayEntry(inner, "")

            ' add whole rect to pick move cursor
            Me.AddSearchArrayEntry(viewRect, "move")
        End Sub

#End Region
    End Class
End Namespace

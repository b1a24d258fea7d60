Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GoWeb
''' <summary>
''' A GoListGroup lays out its member objects sequentially, either vertically or horizontally.
''' </summary>
<Serializable()> _
Public Class GoListGroup
    Inherits GoGroup

    Public Sub New()
        MyBase.New()
        MyBase.InternalFlags = MyBase.InternalFlags And Not 16
    End Sub

#Region "changed hints" ' GoChangedEventArgs.SubHint values
    ''' <summary>
    ''' Sub-hint codes passed to Changed. ChangeValue matches on them to send an undone or redone
    ''' value back through the same setter.
    ''' </summary>
    Public Const ChangedSpacing As Integer = 2501
    Public Const ChangedAlignment As Integer = 2502
    Public Const ChangedLinePen As Integer = 2503
    Public Const ChangedBorderPen As Integer = 2504
    Public Const ChangedBrush As Integer = 2505
    Public Const ChangedCorner As Integer = 2506
    Public Const ChangedTopLeftMargin As Integer = 2507
    Public Const ChangedBottomRightMargin As Integer = 2508
    Public Const ChangedOrientation As Integer = 2509
    Public Const ChangedTopIndex As Integer = 2510
    Public Const ChangedMinimumItemSize As Integer = 2511
#End Region

#Region "public properties"

    ''' <summary>
    ''' Gets or sets additional vertical distance between items.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(0), _
    System.ComponentModel.Description("The additional vertical distance between items." _
    )> _
    Public Overridable Property Spacing() As Single
        Get
            Return mySpacing
        End Get
        Set(ByVal value As Single)
            Dim old As Single = mySpacing
            If old <> value Then
                mySpacing = value
                ' The Single values travel in the rectangle arguments via MakeRect, since the
                ' integer slots can't hold them.
                Changed(ChangedSpacing, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
                ' Skipped while Initializing, so several properties can be set with a single
                ' layout afterwards.
                If Not Initializing Then LayoutChildren(Nothing)
            End If
        End Set
    End Property
    Private mySpacing As Single

    ''' <summary>
    ''' Gets or sets how each item is positioned along the X axis. The default value is 2.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(2), _
    System.ComponentModel.Description("How each item is positioned along the X axis." _
    )> _
    Public Overridable Property Alignment() As Integer
        Get
            Return myAlignment
        End Get
        Set(ByVal value As Integer)
            Dim old As Integer = myAlignment
            If old <> value Then
                myAlignment = value
                ' Like Spacing, a new Alignment triggers a layout unless Initializing.
                Changed(ChangedAlignment, old, Nothing, NullRect, value, Nothing, NullRect)
                If Not Initializing Then LayoutChildren(Nothing)
            End If
        End Set
    End Property
    Private myAlignment As Integer = 2

    ''' <summary>
    ''' The pen used to draw lines separating the items.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(CStr(Nothing)), _
    System.ComponentModel.Description("The pen used to draw lines separating the items." _
    )> _
    Public Overridable Property LinePen() As Pen
        Get
            If myLinePenInfo Is Nothing Then
                Return Nothing
            Else
                Return myLinePenInfo.GetPen
            End If
        End Get
        Set(ByVal value As Pen)
            Dim penInfo As GoShape.GoPenInfo = myLinePenInfo
            Dim newPenInfo As GoShape.GoPenInfo = GoShape.GetPenInfo(value)
            ' The pen infos are compared by reference, so a pen mapping to the same info records
            ' no change and causes no layout.
            If Not penInfo Is newPenInfo Then
                myLinePenInfo = newPenInfo
                Changed(ChangedLinePen, 0, penInfo, NullRect, 0, newPenInfo, NullRect)
                ' Layout depends on the line pen, because a pen wider than Spacing widens the
                ' gaps.
                If Not Initializing Then LayoutChildren(Nothing)
            End If
        End Set
    End Property
    Friend ReadOnly Property LinePenInfo() As GoShape.GoPenInfo
        Get
            Return myLinePenInfo
        End Get
    End Property
    Private myLinePenInfo As GoShape.GoPenInfo = GoShape.GetPenInfo(Nothing)

    ''' <summary>
    ''' Gets and sets the pen used to outline the background of this list group.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(CStr(Nothing)), _
    System.ComponentModel.Description("The pen used to draw an outline for this node." _
    )> _
    Public Overridable Property BorderPen() As Pen
        Get
            If myBorderPenInfo Is Nothing Then
                Return Nothing
            Else
                Return myBorderPenInfo.GetPen
            End If
        End Get
        Set(ByVal value As Pen)
            Dim penInfo As GoShape.GoPenInfo = myBorderPenInfo
            Dim newPenInfo As GoShape.GoPenInfo = GoShape.GetPenInfo(value)
            If Not penInfo Is newPenInfo Then
                myBorderPenInfo = newPenInfo
                ' The border shapes the cached path, so it is dropped before the change is
                ' recorded.
                ResetPath()
                Changed(ChangedBorderPen, 0, penInfo, NullRect, 0, newPenInfo, NullRect)
                ' The border width changes the paint bounds (see ExpandPaintBounds), so the
                ' painted area is invalidated.
                InvalidatePaintBounds()
            End If
        End Set
    End Property
    Friend ReadOnly Property BorderPenInfo() As GoShape.GoPenInfo
        Get
            Return myBorderPenInfo
        End Get
    End Property
    Private myBorderPenInfo As GoShape.GoPenInfo = GoShape.GetPenInfo(Nothing)

    ''' <summary>
    ''' Gets and sets the Brush used to paint the background of this GoListGroup.
    ''' </summary>
    ''' <value>Defaults to Nothing</value>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(CStr(Nothing)), _
    System.ComponentModel.Description("The brush used to fill the outline of this shape." _
    )> _
    Public Overridable Property Brush() As Brush
        Get
            If myBrushInfo Is Nothing Then
                Return Nothing
            Else
                Return myBrushInfo.GetBrush
            End If
        End Get
        Set(ByVal value As Brush)
            Dim brushInfo As GoShape.GoBrushInfo = myBrushInfo
            Dim newBrushInfo As GoShape.GoBrushInfo = GoShape.GetBrushInfo(value)
            If Not brushInfo Is newBrushInfo Then
                ' A fill doesn't move anything, so there is no layout and no path reset.
                myBrushInfo = newBrushInfo
                Changed(ChangedBrush, 0, brushInfo, NullRect, 0, newBrushInfo, NullRect)
            End If
        End Set
    End Property
    Private myBrushInfo As GoShape.GoBrushInfo = GoShape.GetBrushInfo(Nothing)


    ''' <summary>
    ''' Gets and sets the corner radial size for the background of this list group.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.TypeConverter(GetType(GoSizeFConverter)), _
    System.ComponentModel.Description("The maximum radial width and height of each corner" _
    )> _
    Public Overridable Property Corner() As SizeF
        Get
            Return myCorner
        End Get
        Set(ByVal value As SizeF)
            Dim old As SizeF = myCorner
            ' Negative widths or heights are ignored without error. The margins and
            ' MinimumItemSize follow the same rule.
            If old <> value AndAlso value.Width >= 0 AndAlso value.Height >= 0 Then
                myCorner = value
                ' The corner shapes the background path but not the item positions, so no layout
                ' follows.
                ResetPath()
                Changed(ChangedCorner, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
            End If
        End Set
    End Property
    Private myCorner As SizeF

    ''' <summary>
    ''' This is the margin around the text inside the background.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.TypeConverter(GetType(GoSizeFConverter)), _
    System.ComponentModel.Description("The margin around the text inside the background at the left side and the top" _
    )> _
    Public Overridable Property TopLeftMargin() As SizeF
        Get
            Return myTopLeftMargin
        End Get
        Set(ByVal value As SizeF)
            Dim old As SizeF = myTopLeftMargin
            If old <> value AndAlso value.Width >= 0 AndAlso value.Height >= 0 Then
                myTopLeftMargin = value
                Changed(ChangedTopLeftMargin, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
                If Not Initializing Then LayoutChildren(Nothing)
            End If
        End Set
    End Property
    ' This is the margin around the text inside the background.
    Private myTopLeftMargin As SizeF = New SizeF(2, 2)


    ''' <summary>
    ''' This the margin around the text inside the background.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.TypeConverter(GetType(GoSizeFConverter)), _
    System.ComponentModel.Description("The margin around the text inside the background at the right side and the bottom" _
    )> _
    Public Overridable Property BottomRightMargin() As SizeF
        Get
            Return myBottomRightMargin
        End Get
        Set(ByVal value As SizeF)
            Dim old As SizeF = myBottomRightMargin
            If old <> value AndAlso value.Width >= 0 AndAlso value.Height >= 0 Then
                myBottomRightMargin = value
                Changed(ChangedBottomRightMargin, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
                If Not Initializing Then LayoutChildren(Nothing)
            End If
        End Set
    End Property
    ' This the margin around the text inside the background.
    Private myBottomRightMargin As SizeF = New SizeF(2, 2)

    ''' <summary>
    ''' Gets and sets Orientation - The default values is Orientation.Vertical.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(1), _
    System.ComponentModel.Description("How LayoutChildren will position the items." _
    )> _
    Public Overridable Property Orientation() As Orientation
        Get
            Return myOrientation
        End Get
        Set(ByVal value As Orientation)
            Dim old As Orientation = myOrientation
            If old <> value Then
                myOrientation = value
                Changed(ChangedOrientation, old, Nothing, NullRect, value, Nothing, NullRect)
                If Not Initializing Then LayoutChildren(Nothing)
            End If
        End Set
    End Property
    Private myOrientation As Orientation = Orientation.Vertical

    ''' <summary>
    ''' Gets and sets the zero-based index identifying the item to use as the first item that is displayed.
    ''' </summary>
    ''' <remarks>A negative value shows all items.</remarks>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DefaultValue(-1), _
    System.ComponentModel.Description("The index of the first visible list item" _
    )> _
    Public Property TopIndex() As Integer
        Get
            Return myTopIndex
        End Get
        Set(ByVal value As Integer)
            Dim old As Integer = myTopIndex
            ' Every negative value is stored as -1, so going from -5 to -1 records no change.
            Dim new_value As Integer = Math.Max(-1, value)
            If old <> new_value Then
                myTopIndex = new_value
                Changed(ChangedTopIndex, old, Nothing, NullRect, new_value, Nothing, NullRect)
                ' Items hidden by an earlier scroll are made visible and printable again, since
                ' layout only changes visibility when TopIndex is 0 or more.
                If new_value < 0 Then
                    ' show all
                    For Each obj As GoObject In Me
                        obj.Visible = True
                        obj.Printable = True
                    Next
                Else
                    ' Layout decides which items are shown. The views are invalidated so items
                    ' hidden by the new index disappear.
                    InvalidateViews()
                End If
                If Not Initializing Then LayoutChildren(Nothing)
            End If
        End Set
    End Property
    ' the index of the first visible list item
    Private myTopIndex As Integer = -1


    ''' <summary>
    ''' Gets and Sets the minimum Width and Height for each item.
    ''' </summary>
    ''' <remarks>Default Width and Height, 1.</remarks>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.TypeConverter(GetType(GoSizeFConverter)), _
    System.ComponentModel.Description("The minimum Width and Height for each item" _
    )> _
    Public Overridable Property MinimumItemSize() As SizeF
        Get
            Return myMinimumItemSize
        End Get
        Set(ByVal value As SizeF)
            Dim old As SizeF = myMinimumItemSize
            If old <> value AndAlso value.Width >= 0 AndAlso value.Height >= 0 Then
                myMinimumItemSize = value
                Changed(ChangedMinimumItemSize, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
                If Not Initializing Then LayoutChildren(Nothing)
            End If
        End Set
    End Property
    Private myMinimumItemSize As New SizeF(1, 1)
#End Region

    ''' <summary>
    ''' Change values relevant to GoListGroup on undo or redo.
    ''' </summary>
    Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
        ' Privately defined values relate specifically to GoListGroup and are changed here.
        ' Other values are handled by the base class, GoGroup.
        Select Case e.SubHint
            Case ChangedSpacing
                Spacing = e.GetFloat(undo)

            Case ChangedAlignment
                Alignment = e.GetInt(undo)

            Case ChangedLinePen
                ' The recorded value may be a Pen or the GoPenInfo stored by the setter, and both
                ' are accepted.
                Dim val As Object = e.GetValue(undo)
                If TypeOf val Is Pen Then
                    LinePen = DirectCast(val, Pen)
                ElseIf TypeOf val Is GoShape.GoPenInfo Then
                    LinePen = DirectCast(val, GoShape.GoPenInfo).GetPen
                End If

            Case ChangedBorderPen
                Dim val As Object = e.GetValue(undo)
                If TypeOf val Is Pen Then
                    BorderPen = DirectCast(val, Pen)
                ElseIf TypeOf val Is GoShape.GoPenInfo Then
                    BorderPen = DirectCast(val, GoShape.GoPenInfo).GetPen
                End If

            Case ChangedBrush
                Dim val As Object = e.GetValue(undo)
                If TypeOf val Is Brush Then
                    Brush = DirectCast(val, Brush)
                ElseIf TypeOf val Is GoShape.GoBrushInfo Then
                    Brush = DirectCast(val, GoShape.GoBrushInfo).GetBrush
                End If

            Case ChangedCorner
                Corner = e.GetSize(undo)

            Case ChangedTopLeftMargin
                TopLeftMargin = e.GetSize(undo)

            Case ChangedBottomRightMargin
                BottomRightMargin = e.GetSize(undo)

            Case ChangedOrientation
                ' The orientation is recorded as an integer and converted back here.
                Orientation = CType(e.GetInt(undo), Orientation)

            Case ChangedTopIndex
                TopIndex = e.GetInt(undo)

            Case ChangedMinimumItemSize
                MinimumItemSize = e.GetSize(undo)

            ' After the base change for sub-hint 1001, the cached path is dropped so it is
            ' rebuilt.
            Case 1001
                MyBase.ChangeValue(e, undo)
                ResetPath()

            Case Else
                MyBase.ChangeValue(e, undo)
        End Select
    End Sub

    ''' <summary>
    ''' Computes the bounds from the visible items, the spacing and the margins.
    ''' </summary>
    ''' <remarks>When TopIndex is set, the current bounds are kept.</remarks>
    Protected Overrides Function ComputeBounds() As RectangleF
        ' With TopIndex set, the size decides how many items show, so the bounds are kept instead
        ' of growing to fit the items.
        If TopIndex >= 0 Then
            ' A 10 by 10 box at the origin is treated as unset, and the first visible item's
            ' bounds are used instead.
            If Bounds = New RectangleF(0, 0, 10, 10) Then
                For Each obj As GoObject In Me
                    If obj.Visible Then
                        Return obj.Bounds
                    End If
                Next
            End If
            Return Bounds
        End If

        Dim rect As RectangleF = Bounds
        Dim margin0 As SizeF = TopLeftMargin
        Dim margin1 As SizeF = BottomRightMargin
        Dim w As Single = 0
        Dim h As Single = 0
        Dim sp As Single = Spacing
        ' A line pen wider than Spacing widens every gap to the pen width, e.g. Spacing 2 with a
        ' 3-wide pen gives gaps of 3. LayoutChildren and PaintDecoration apply the same rule.
        If LinePenInfo IsNot Nothing Then
            sp = Math.Max(LinePenInfo.Width, sp)
        End If

        If Me.Orientation = Orientation.Vertical Then
            ' Width is the widest item, hidden ones included. Height sums only the visible items,
            ' with one gap between neighbours. E.g. three visible items 10 high, gap 2 and margins
            ' 2 and 2 give 10+2+10+2+10+4 = 38.
            For Each obj As GoObject In Me
                If obj IsNot Nothing Then
                    w = Math.Max(w, obj.Width)
                    If obj.Visible Then
                        ' h > 0 stands for a preceding item, so no gap is added after a leading
                        ' zero-height item.
                        If h > 0 Then h += sp
                        h += obj.Height
                    End If
                End If
            Next
        Else ' Orientation
            For Each obj As GoObject In Me
                If obj IsNot Nothing Then
                    h = Math.Max(h, obj.Height)
                    If obj.Visible Then
                        If w > 0 Then w += sp
                        w += obj.Width
                    End If
                End If
            Next
        End If

        rect.Width = w + margin0.Width + margin1.Width
        rect.Height = h + margin0.Height + margin1.Height
        Return rect
    End Function

    ''' <summary>
    ''' A GraphicsPath is a GDI+ object, so it isn't serialized. GetPath rebuilds it whenever it is
    ''' Nothing.
    ''' </summary>
    <NonSerialized()> _
    Private myPath As Drawing2D.GraphicsPath

    ''' <summary>
    ''' Gets a rounded rectangular path for the background, offset by the given distances.
    ''' </summary>
    ''' <param name="offx">The horizontal offset.</param>
    ''' <param name="offy">The vertical offset.</param>
    ''' <returns>A temporary path when offset, otherwise the cached path.</returns>
    Private Function GetPath(ByVal offx As Single, ByVal offy As Single) As Drawing2D.GraphicsPath
        Dim r As RectangleF = Bounds
        Dim c As SizeF = Corner
        ' An offset path, used for the shadow, is built fresh on each call and must be handed to
        ' DisposePath. The unoffset path is cached until ResetPath.
        If offx <> 0 OrElse offy <> 0 Then
            ' Use a temporary path
            Dim path As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
            GoRoundedRectangle.MakeRoundedRectangularPath(path, offx, offy, r, c)
            Return path
        Else
            ' Reuse the cached path
            If myPath Is Nothing Then
                myPath = New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
                GoRoundedRectangle.MakeRoundedRectangularPath(myPath, 0, 0, r, c)
            End If
            Return myPath
        End If
    End Function

    ''' <summary>
    ''' Positions the items one after another inside the margins.
    ''' </summary>
    ''' <remarks>When TopIndex is set, items before it and items that don't fit are hidden.</remarks>
    Public Overrides Sub LayoutChildren(ByVal childchanged As GoObject)
        If Initializing Then Exit Sub
        ' Children may move, so the cached background path is dropped first.
        ResetPath()

        ' layout all of the children that make us up
        Dim margin0 As SizeF = TopLeftMargin
        Dim margin1 As SizeF = BottomRightMargin
        Dim sp As Single = Spacing
        If LinePenInfo IsNot Nothing Then
            sp = Math.Max(LinePenInfo.Width, sp)
        End If

        Dim top As Integer = TopIndex
        ' Visibility is settled before positioning, because the positioning pass gives hidden
        ' items no room.
        If top >= 0 Then
            If Me.Orientation = Orientation.Vertical Then

                Dim sumh As Single = 0
                ' limit is the inside height between the margins. Item top is always shown even if
                ' it alone overflows. Each later item shows only if the running total plus one gap
                ' plus its height still fits, so a smaller item after a hidden one may still show.
                ' E.g. limit 30, heights 10, gap 2: 10, then 22, then 34 > 30 hides the third.
                Dim limit As Single = Me.Height - margin0.Height - margin1.Height
                For i As Integer = 0 To Me.Count - 1
                    Dim obj As GoObject = Me(i)
                    If i < top Then
                        obj.Visible = False
                        obj.Printable = False

                    ElseIf i <> top AndAlso sumh + sp + obj.Height > limit Then
                        obj.Visible = False
                        obj.Printable = False
                    Else
                        If sumh > 0 Then sumh += sp
                        sumh += obj.Height
                        obj.Visible = True
                        obj.Printable = True
                    End If
                Next

            Else ' Orientation
                Dim sumw As Single = 0
                Dim limit As Single = Me.Width - margin0.Width - margin1.Width
                For i As Integer = 0 To Me.Count - 1
                    Dim obj As GoObject = Me(i)
                    If i < top Then
                        obj.Visible = False
                        obj.Printable = False

                    ElseIf i <> top AndAlso sumw + sp + obj.Width > limit Then
                        obj.Visible = False
                        obj.Printable = False
                    Else
                        If sumw > 0 Then sumw += sp
                        sumw += obj.Width
                        obj.Visible = True
                        obj.Printable = True
                    End If
                Next
            End If
        End If

        Dim x As Single = Me.Left
        Dim y As Single = Me.Top

        Dim maxW As Single = 0
        Dim maxH As Single = 0
        If LinePenInfo IsNot Nothing Then
            sp = Math.Max(LinePenInfo.Width, sp)
        End If

        ' These maxima cover only visible items, unlike ComputeMaximumItemSize.
        For Each obj As GoObject In Me
            If obj IsNot Nothing AndAlso obj.Visible Then
                maxW = Math.Max(maxW, obj.Width)
                maxH = Math.Max(maxH, obj.Height)
            End If
        Next

        Dim tx As Single = x + margin0.Width
        Dim ty As Single = y + margin0.Height

        If Me.Orientation = Orientation.Vertical Then
            Dim py As Single = ty
            For i As Integer = 0 To Me.Count - 1
                Dim prevy As Single = py
                ' LayoutItem returns the item's far edge along the axis. A hidden or missing item
                ' returns the start unchanged, so no gap is added for it.
                py = Math.Max(py, LayoutItem(i, New RectangleF(tx, py, maxW, maxH - py)))
                If py > prevy Then
                    py += sp
                End If
            Next
        Else ' Orientation
            Dim px As Single = tx
            For i As Integer = 0 To Me.Count - 1
                Dim prevx As Single = px
                px = Math.Max(px, LayoutItem(i, New RectangleF(px, ty, maxW - px, maxH)))
                If px > prevx Then
                    px += sp
                End If
            Next
        End If
        ' Marks the bounds for recomputation now that the children have moved.
        InvalidBounds = True
    End Sub

    ''' <summary>
    ''' Positions one item within a cell according to the Alignment.
    ''' </summary>
    ''' <param name="i">the index of the child.</param>
    ''' <param name="cell">the rectangle that is to hold the item.</param>
    ''' <returns>the cell's start plus the item's extent along the orientation.</returns>
    Public Overridable Function LayoutItem(ByVal i As Integer, ByVal cell As RectangleF) As Single
        ' Horizontal: each item starts at cell.X, and Alignment puts it at the cell's top (2, 4,
        ' 32), its bottom (8, 16, 128) or its middle (any other value).
        If Me.Orientation <> Orientation.Vertical Then
            Dim px As Single = cell.X

            Dim obj As GoObject = Me(i)
            If obj Is Nothing Then Return px

            ' Hidden items are parked at the cell start and take no room.
            If Not obj.Visible Then
                obj.Position = New PointF(cell.X, cell.Y)
                Return px
            End If

            Select Case Alignment
                Case 2, 4, 32
                    obj.Position = New PointF(px, cell.Y)
                Case 8, 16, 128
                    obj.Position = New PointF(px, cell.Y + cell.Height - obj.Height)
                Case Else
                    ' default do centered vertically
                    obj.Position = New PointF(px, cell.Y + (cell.Height - obj.Height) / 2)
            End Select
            Return px + obj.Width

        Else ' orientation
            Dim py As Single = cell.Y
            Dim obj As GoObject = Me(i)
            If obj Is Nothing Then Return py

            If Not obj.Visible Then
                obj.Position = New PointF(cell.X, cell.Y)
                Return py
            End If

            ' Vertical: Alignment centres the item (1, 3, 5, 6, 7 and any unlisted value), or sets
            ' it to the left (2, 16, 256) or the right (4, 8, 64) of the cell. E.g. cell.X 2,
            ' width 40, item 30 wide: centred at 7, right at 12.
            Dim pos As PointF
            Select Case Alignment
                Case 1, 3, 5, 6, 7
                    pos = New PointF(cell.X + (cell.Width - obj.Width) / 2, py)
                Case 2, 16, 256
                    pos = New PointF(cell.X, py)
                Case 4, 8, 64
                    pos = New PointF(cell.X + cell.Width - obj.Width, py)
                Case Else
                    pos = New PointF(cell.X + (cell.Width - obj.Width) / 2, py)
            End Select
            obj.Position = pos
            Return py + obj.Height
        End If
    End Function

    ''' <summary>
    ''' Computes the maximum item width and height 
    ''' </summary>
    ''' <returns>The largest width and the largest height of the items.</returns>
    Public Overridable Function ComputeMaximumItemSize() As SizeF
        Dim w As Single = 0
        Dim h As Single = 0
        ' Hidden items count too, so a resize keeps room for items that scrolling has hidden.
        For Each obj As GoObject In Me
            If obj.Width > w Then w = obj.Width
            If obj.Height > h Then h = obj.Height
        Next
        Return New SizeF(w, h)
    End Function

    ''' <summary>
    ''' Paints the decoration and then the items of the GoListGroup
    ''' </summary>
    ''' <param name="g">The Graphics for the Paint operation.</param>
    ''' <param name="view">The GoView for the Paint operation.</param>
    Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
        ' The decoration is drawn first so the items paint over the background and the lines.
        PaintDecoration(g, view)
        MyBase.Paint(g, view)
    End Sub

    ''' <summary>
    ''' Gets and sets the Bounds.
    ''' </summary>
    ''' <value>Bounds as a RectangleF.</value>
    Public Overrides Property Bounds() As RectangleF
        Get
            Return MyBase.Bounds
        End Get
        Set(ByVal value As RectangleF)
            ' The cached path holds absolute coordinates, so any move or resize must drop it.
            ResetPath()
            MyBase.Bounds = value
        End Set
    End Property

    ''' <summary>
    ''' Implements interactive resizing of GoListGroup, keeping room for the largest item and the margins.
    ''' </summary>
    ''' <param name="view">The view in which the resize happens.</param>
    ''' <param name="origRect">The original bounds.</param>
    ''' <param name="newPoint">The current point.</param>
    ''' <param name="whichHandle">The handle being dragged.</param>
    ''' <param name="evttype">The state of the input.</param>
    ''' <param name="min">Minimum size.</param>
    ''' <param name="max">Maximum size.</param>
    Public Overrides Sub DoResize(ByVal view As GoView, ByVal origRect As RectangleF, ByVal newPoint As PointF, ByVal whichHandle As Integer, ByVal evttype As GoInputState, ByVal min As SizeF, ByVal max As SizeF)
        ' The largest item is raised to at least MinimumItemSize before the margins are added.
        Dim size As SizeF = Me.ComputeMaximumItemSize
        Dim minSize As SizeF = Me.MinimumItemSize
        size.Width = Math.Max(size.Width, minSize.Width)
        size.Height = Math.Max(size.Height, minSize.Height)

        Dim margin0 As SizeF = TopLeftMargin
        Dim margin1 As SizeF = BottomRightMargin
        ' Vertical: the minimum height is one largest item plus both margins, e.g. 10 + 2 + 2 =
        ' 14. The minimum width leaves out the margins. Horizontal mirrors this.
        If Me.Orientation = Orientation.Vertical Then
            min.Height = margin0.Height + size.Height + margin1.Height
            min.Width = size.Width
        Else ' Orientation
            min.Width = margin0.Width + size.Width + margin1.Width
            min.Height = size.Height
        End If

        MyBase.DoResize(view, origRect, newPoint, whichHandle, evttype, min, max)
    End Sub

    ''' <summary>
    ''' Expands the paint bounds by half the width of the border pen.
    ''' </summary>
    ''' <param name="rect">The bounds to expand.</param>
    ''' <param name="view">GoView that displays the list and its items.</param>
    ''' <returns>The expanded bounds.</returns>
    Public Overrides Function ExpandPaintBounds(ByVal rect As RectangleF, ByVal view As GoView) As RectangleF
        rect = MyBase.ExpandPaintBounds(rect, view)
        If BorderPenInfo IsNot Nothing Then
            ' Half the border pen lies outside the outline, so a 4-wide border adds 2 on every
            ' side.
            Dim delta As Single = BorderPenInfo.Width / 2
            GoObject.InflateRect(rect, delta, delta)
        End If
        Return rect
    End Function

    ''' <summary>
    ''' Rescales the children only when AutoRescales is set.
    ''' </summary>
    ''' <param name="old">The bounds before the resize.</param>
    Protected Overloads Overrides Sub RescaleChildren(ByVal old As RectangleF)
        ' Items keep their size on a resize unless AutoRescales is set.
        If AutoRescales Then
            MyBase.RescaleChildren(old)
        End If
    End Sub

    ''' <summary>
    ''' Copies the children, making sure the copy does not share the cached path.
    ''' </summary>
    ''' <param name="newgroup">The group being copied to.</param>
    ''' <param name="env">The copy dictionary.</param>
    Protected Overrides Sub CopyChildren(ByVal newgroup As GoGroup, ByVal env As GoCopyDictionary)
        Dim newgroup_ As GoListGroup = DirectCast(newgroup, GoListGroup)
        ' The copy must not share this group's GDI+ path, since disposing it through one group
        ' would break the other.
        If newgroup_ IsNot Nothing Then newgroup_.myPath = Nothing
        MyBase.CopyChildren(newgroup, env)
    End Sub

    ''' <summary>
    ''' Discards the cached background path.
    ''' </summary>
    Private Sub ResetPath()
        ' Dispose frees the GDI+ handle, and Nothing makes the next GetPath rebuild from the
        ' current bounds and corner.
        If myPath IsNot Nothing Then
            myPath.Dispose()
            myPath = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Disposes a temporary path, but not the cached one.
    ''' </summary>
    Private Sub DisposePath(ByVal path As Drawing2D.GraphicsPath)
        ' Only temporary paths are disposed here. The cached one lives until ResetPath.
        If path IsNot myPath Then
            path.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' This draws the shadow, the background and the lines between the items.
    ''' </summary>
    ''' <param name="g">The graphics used for rendering.</param>
    ''' <param name="view">The view that displays the GoListGroup.</param>
    Public Overridable Sub PaintDecoration(ByVal g As Graphics, ByVal view As GoView)

        If Shadowed Then
            Dim offset As SizeF = GetShadowOffset(view)
            Dim path As Drawing2D.GraphicsPath = GetPath(offset.Width, offset.Height)
            ' The shadow is filled when there is a brush, otherwise outlined at the border pen's
            ' width. With neither, no shadow is drawn.
            If Me.Brush IsNot Nothing Then
                Dim shadowb As Brush = GetShadowBrush(view)
                GoShape.DrawPath(g, view, Nothing, shadowb, path)
            ElseIf Me.BorderPen IsNot Nothing Then
                Dim shadowp As Pen = GetShadowPen(view, GoShape.GetPenWidth(Me.BorderPen))
                GoShape.DrawPath(g, view, shadowp, Nothing, path)
            End If
            DisposePath(path)
        End If

        Dim bgpath As Drawing2D.GraphicsPath = GetPath(0, 0)
        GoShape.DrawPath(g, view, BorderPen, Brush, bgpath)

        ' now paint the lines between items
        Dim pen As Pen = LinePen
        If pen IsNot Nothing Then
            Dim x As Single = Me.Left
            Dim y As Single = Me.Top
            Dim w As Single = Me.Width
            Dim h As Single = Me.Height

            ' Each separator is drawn in the middle of a gap and spans the full width, across the
            ' margins. E.g. top margin 2, first item 10 high, gap 3: the line lies at Top + 2 + 10
            ' + 1.5.
            Dim sp As Single = Math.Max(GoShape.GetPenWidth(pen), Me.Spacing)
            Dim margin0 As SizeF = TopLeftMargin

            If Me.Orientation = Orientation.Vertical Then
                Dim starty As Single = y + margin0.Height
                Dim sumh As Single = 0
                For i As Integer = 0 To Me.Count - 1
                    Dim obj As GoObject = Me(i)
                    If obj IsNot Nothing AndAlso obj.Visible Then
                        ' draw a line before each item but the first
                        If sumh > 0 Then
                            GoShape.DrawLine(g, view, pen, x, starty + sumh + sp / 2, x + w, starty + sumh + sp / 2)
                            sumh += sp
                        End If
                        sumh += obj.Height
                    End If
                Next
            Else ' Orientation
                Dim startx As Single = x + margin0.Width
                Dim sumw As Single = 0
                For i As Integer = 0 To Me.Count - 1
                    Dim obj As GoObject = Me(i)
                    If obj IsNot Nothing AndAlso obj.Visible Then
                        ' draw a line before each item but the first
                        If sumw > 0 Then
                            GoShape.DrawLine(g, view, pen, startx + sumw + sp / 2, y, startx + sumw + sp / 2, y + h)
                            sumw += sp
                        End If
                        sumw += obj.Width
                    End If
                Next
            End If
        End If
        DisposePath(bgpath)
    End Sub
End Class
End Namespace

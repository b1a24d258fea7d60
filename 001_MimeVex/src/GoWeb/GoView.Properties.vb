Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Globalization
Imports System.Web.UI

Namespace GoWeb

    ''' <summary>
    ''' The properties of GoView and the members that paint, pick, scroll and raise events.
    ''' </summary>
    Partial Public Class GoView

#Region " Document, layers, selection "

        ''' <summary>
        ''' Read-only at run time because it is hidden from the designer. The setter ignores Nothing
        ''' and the current document, so it raises no event in those cases. Otherwise it unhooks the
        ''' old document's Changed handler, empties the selection, hooks the new document, takes its
        ''' world scale, rebuilds the layers and raises PropertyChanged.
        ''' </summary>
        <Browsable(False)> _
        Public Overridable Property Document() As GoDocument
            Get
                Return myDocument
            End Get
            Set(ByVal value As GoDocument)
                If value Is Nothing OrElse value Is myDocument Then Return
                ' Unhooks before the switch, so later changes to the previous document no longer
                ' reach SafeOnDocumentChanged for this view.
                If myDocument IsNot Nothing Then RemoveHandler myDocument.Changed, myDocChangedEventHandler
                ' Cleared before myDocument changes, so no object of the previous document stays
                ' selected under the new one.
                If mySelection IsNot Nothing Then mySelection.Clear()
                myDocument = value
                AddHandler myDocument.Changed, myDocChangedEventHandler
                ' The world scale is read only at this point, so WorldScale reflects the
                ' document's value as of this assignment.
                myHorizWorld = value.WorldScale.Width
                myVertWorld = value.WorldScale.Height
                ' Runs after myDocument holds the new document, so anything it reads through
                ' Document sees the new one.
                InitializeLayersFromDocument()
                RaisePropertyChangedEvent("Document")
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Selection() As GoSelection
            Get
                Return mySelection
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Layers() As GoLayerCollection Implements IGoLayerCollectionContainer.Layers
            Get
                Return myLayers
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property BackgroundLayer() As GoLayer
            Get
                Return myBackgroundLayer
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property BackgroundGrid() As GoGrid
            Get
                Return myBackgroundGrid
            End Get
        End Property

        ''' <summary>
        ''' Returns the same object as BackgroundGrid.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property Grid() As GoGrid
            Get
                Return myBackgroundGrid
            End Get
        End Property

        ''' <summary>
        ''' Reads None when there is no background grid. Without a grid the setter does nothing and
        ''' raises no event. PropertyChanged is raised only when the grid's style actually changes.
        ''' </summary>
        <Category("Grid"), DefaultValue(GoViewGridStyle.None)> _
        Public Overridable Property GridStyle() As GoViewGridStyle
            Get
                If myBackgroundGrid Is Nothing Then Return GoViewGridStyle.None
                Return myBackgroundGrid.Style
            End Get
            Set(ByVal value As GoViewGridStyle)
                If myBackgroundGrid IsNot Nothing AndAlso myBackgroundGrid.Style <> value Then
                    myBackgroundGrid.Style = value
                    RaisePropertyChangedEvent("GridStyle")
                End If
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Sheet() As GoSheet
            Get
                Return mySheet
            End Get
        End Property

        ''' <summary>The first value other than None creates the sheet in the background layer.</summary>
        <Category("Appearance"), DefaultValue(GoViewSheetStyle.None)> _
        Public Property SheetStyle() As GoViewSheetStyle
            Get
                Return mySheetStyle
            End Get
            Set(ByVal value As GoViewSheetStyle)
                ' Setting the current style again is a no-op with no event.
                If mySheetStyle = value Then Return
                mySheetStyle = value
                ' The sheet is created once, on the first style other than None. It goes into the
                ' background layer only if that layer exists at that moment.
                If value <> GoViewSheetStyle.None AndAlso mySheet Is Nothing Then
                    mySheet = CreateSheet()
                    If myBackgroundLayer IsNot Nothing Then myBackgroundLayer.Add(mySheet)
                End If
                ' Returning to None hides the sheet but keeps it, so DocumentSize stops counting
                ' it while it is invisible.
                If mySheet IsNot Nothing Then mySheet.Visible = (value <> GoViewSheetStyle.None)
                RaisePropertyChangedEvent("SheetStyle")
            End Set
        End Property

#End Region

#Region " Scroll and scale "

        ''' <summary>
        ''' The setter stores LimitDocPosition's result rather than the requested point.
        ''' PropertyChanged fires only when that limited point differs from the current origin, so a
        ''' scroll already held at its limit raises nothing.
        ''' </summary>
        <Browsable(False)> _
        Public Property DocPosition() As PointF
            Get
                Return myOrigin
            End Get
            Set(ByVal value As PointF)
                Dim p As PointF = LimitDocPosition(value)
                If p <> myOrigin Then
                    myOrigin = p
                    RaisePropertyChangedEvent("DocPosition")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter reports only the horizontal scale.
        ''' </summary>
        <Category("Appearance"), DefaultValue(1.0F)> _
        Public Property DocScale() As Single
            Get
                Return myHorizScale
            End Get
            Set(ByVal value As Single)
                Dim s As Single = LimitDocScale(value)
                ' Both scales are checked, so a value equal to the horizontal scale still takes
                ' effect when the vertical scale differs, making both equal again.
                If s <> myHorizScale OrElse s <> myVertScale Then
                    myHorizScale = s
                    myVertScale = s
                    RaisePropertyChangedEvent("DocScale")
                End If
            End Set
        End Property

        ''' <summary>The part of the document the display rectangle shows.</summary>
        <Browsable(False)> _
        Public ReadOnly Property DocExtent() As RectangleF
            Get
                ' The extent starts at DocPosition and has DocExtentSize, so it moves with
                ' scrolling and shrinks or grows with DocScale.
                Dim pos As PointF = DocPosition
                Dim sz As SizeF = DocExtentSize
                Return New RectangleF(pos.X, pos.Y, sz.Width, sz.Height)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DocExtentSize() As SizeF
            Get
                ' The display rectangle's pixel size, converted to document units by
                ' ConvertViewToDoc.
                Return ConvertViewToDoc(DisplayRectangle.Size)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DocumentSize() As SizeF
            Get
                ' The size is measured from DocumentTopLeft, so when negative coordinates are
                ' hidden the part left of or above zero is not counted.
                Dim tl As PointF = DocumentTopLeft
                Dim r As RectangleF = ComputeDocumentBounds()
                Dim doc As GoDocument = Document
                ' Takes the farther right edge of the document's declared area and its computed
                ' bounds. Example: tl.X 0, doc.TopLeft.X 0, doc.Size.Width 500 and r.Right 620
                ' give w 620.
                Dim w As Single = Math.Max(doc.TopLeft.X + doc.Size.Width, r.Right) - tl.X
                Dim h As Single = Math.Max(doc.TopLeft.Y + doc.Size.Height, r.Bottom) - tl.Y
                ' A visible sheet adds mySheetRoom beyond its edges. Example: with Right 600 and
                ' room width 50, the 620 above becomes 650.
                If mySheet IsNot Nothing AndAlso mySheet.Visible Then
                    w = Math.Max(w, mySheet.Right + mySheetRoom.Width - tl.X)
                    h = Math.Max(h, mySheet.Bottom + mySheetRoom.Height - tl.Y)
                End If
                ' Both dimensions are clamped at zero, so the size is never negative.
                Return New SizeF(Math.Max(0, w), Math.Max(0, h))
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DocumentTopLeft() As PointF
            Get
                Dim doc As GoDocument = Document
                Dim r As RectangleF = ComputeDocumentBounds()
                ' Takes the nearer of the declared top-left and the content bounds. Example: r.X
                ' -40 and doc.TopLeft.X 0 give x -40.
                Dim x As Single = Math.Min(doc.TopLeft.X, r.X)
                Dim y As Single = Math.Min(doc.TopLeft.Y, r.Y)
                ' With negative coordinates hidden, that -40 becomes 0, and content left of or
                ' above zero falls outside the scrollable area.
                If Not ShowsNegativeCoordinates Then
                    x = Math.Max(0, x)
                    y = Math.Max(0, y)
                End If
                Return New PointF(x, y)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property WorldScale() As SizeF
            Get
                Return New SizeF(myHorizWorld, myVertWorld)
            End Get
        End Property

        ''' <summary>
        ''' The setter only stores the flag. It raises no event and does not re-limit the current
        ''' DocPosition.
        ''' </summary>
        <Category("Behavior"), DefaultValue(True)> _
        Public Overridable Property ShowsNegativeCoordinates() As Boolean
            Get
                Return myShowsNegativeCoordinates
            End Get
            Set(ByVal value As Boolean)
                myShowsNegativeCoordinates = value
            End Set
        End Property

        ''' <summary>
        ''' The image area inside the scroll margins. It is stored in myDisplayRectangle, which the
        ''' coordinate conversions read; while a bitmap is being made, the field is returned as set.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property DisplayRectangle() As Rectangle
            Get
                ' The rectangle is recomputed only while myViewSize.Width is negative. Otherwise
                ' the stored field is returned unchanged.
                If myViewSize.Width < 0 Then
                    Dim w As Integer = CInt(Fix(Width.Value))
                    Dim h As Integer = CInt(Fix(Height.Value))
                    ' The margin is taken off both sides. Example: a 400 by 300 control with a 16
                    ' by 16 margin gives (16, 16, 368, 268). A 20-pixel-wide control gives width
                    ' 0, not -12.
                    myDisplayRectangle = New Rectangle(myBorderSize.Width, myBorderSize.Height, Math.Max(0, w - 2 * myBorderSize.Width), Math.Max(0, h - 2 * myBorderSize.Height))
                End If
                Return myDisplayRectangle
            End Get
        End Property

#End Region

#Region " Appearance and permissions "

        ''' <summary>
        ''' Only stored here. PaintView copies this setting and the next four onto the Graphics
        ''' before any painting.
        ''' </summary>
        Public Property SmoothingMode() As SmoothingMode
            Get
                Return mySmoothingMode
            End Get
            Set(ByVal value As SmoothingMode)
                mySmoothingMode = value
            End Set
        End Property

        Public Property TextRenderingHint() As TextRenderingHint
            Get
                Return myTextRenderingHint
            End Get
            Set(ByVal value As TextRenderingHint)
                myTextRenderingHint = value
            End Set
        End Property

        Public Property InterpolationMode() As InterpolationMode
            Get
                Return myInterpolationMode
            End Get
            Set(ByVal value As InterpolationMode)
                myInterpolationMode = value
            End Set
        End Property

        Public Property CompositingQuality() As CompositingQuality
            Get
                Return myCompositingQuality
            End Get
            Set(ByVal value As CompositingQuality)
                myCompositingQuality = value
            End Set
        End Property

        Public Property PixelOffsetMode() As PixelOffsetMode
            Get
                Return myPixelOffsetMode
            End Get
            Set(ByVal value As PixelOffsetMode)
                myPixelOffsetMode = value
            End Set
        End Property

        ''' <summary>
        ''' Stored only. The painting code that reads these values lies outside this part of the
        ''' class.
        ''' </summary>
        Public Property ShadowColor() As Color
            Get
                Return myShadowColor
            End Get
            Set(ByVal value As Color)
                myShadowColor = value
            End Set
        End Property

        Public Property ShadowOffset() As SizeF
            Get
                Return myShadowOffset
            End Get
            Set(ByVal value As SizeF)
                myShadowOffset = value
            End Set
        End Property

        Public Property ResizeHandleSize() As SizeF
            Get
                Return myResizeHandleSize
            End Get
            Set(ByVal value As SizeF)
                myResizeHandleSize = value
            End Set
        End Property

        Public Property ResizeHandlePenWidth() As Single
            Get
                Return myResizeHandlePenWidth
            End Get
            Set(ByVal value As Single)
                myResizeHandlePenWidth = value
            End Set
        End Property

        Public Property BoundingHandlePenWidth() As Single
            Get
                Return myBoundingHandlePenWidth
            End Get
            Set(ByVal value As Single)
                myBoundingHandlePenWidth = value
            End Set
        End Property

        Public Property PrimarySelectionColor() As Color
            Get
                Return myPrimarySelectionColor
            End Get
            Set(ByVal value As Color)
                myPrimarySelectionColor = value
            End Set
        End Property

        Public Property SecondarySelectionColor() As Color
            Get
                Return mySecondarySelectionColor
            End Get
            Set(ByVal value As Color)
                mySecondarySelectionColor = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given. No range is checked here.
        ''' </summary>
        Public Property MaximumSelectionCount() As Integer
            Get
                Return myMaximumSelectionCount
            End Get
            Set(ByVal value As Integer)
                myMaximumSelectionCount = value
            End Set
        End Property

        ''' <summary>
        ''' These flags and the selection settings below are plain stored values that are checked
        ''' elsewhere.
        ''' </summary>
        Public Property HidesSelection() As Boolean
            Get
                Return myHidesSelection
            End Get
            Set(ByVal value As Boolean)
                myHidesSelection = value
            End Set
        End Property

        Public Property SelectInRectangleStyle() As GoPickInRectangleStyle
            Get
                Return mySelectInRectangleStyle
            End Get
            Set(ByVal value As GoPickInRectangleStyle)
                mySelectInRectangleStyle = value
            End Set
        End Property

        Public Property AllowSelect() As Boolean
            Get
                Return myAllowSelect
            End Get
            Set(ByVal value As Boolean)
                myAllowSelect = value
            End Set
        End Property

        Public Property AllowMove() As Boolean
            Get
                Return myAllowMove
            End Get
            Set(ByVal value As Boolean)
                myAllowMove = value
            End Set
        End Property

        Public Property AllowCopy() As Boolean
            Get
                Return myAllowCopy
            End Get
            Set(ByVal value As Boolean)
                myAllowCopy = value
            End Set
        End Property

        Public Property AllowResize() As Boolean
            Get
                Return myAllowResize
            End Get
            Set(ByVal value As Boolean)
                myAllowResize = value
            End Set
        End Property

        Public Property AllowReshape() As Boolean
            Get
                Return myAllowReshape
            End Get
            Set(ByVal value As Boolean)
                myAllowReshape = value
            End Set
        End Property

        Public Property AllowDelete() As Boolean
            Get
                Return myAllowDelete
            End Get
            Set(ByVal value As Boolean)
                myAllowDelete = value
            End Set
        End Property

        Public Property AllowInsert() As Boolean
            Get
                Return myAllowInsert
            End Get
            Set(ByVal value As Boolean)
                myAllowInsert = value
            End Set
        End Property

        Public Property AllowLink() As Boolean
            Get
                Return myAllowLink
            End Get
            Set(ByVal value As Boolean)
                myAllowLink = value
            End Set
        End Property

        Public Property AllowEdit() As Boolean
            Get
                Return myAllowEdit
            End Get
            Set(ByVal value As Boolean)
                myAllowEdit = value
            End Set
        End Property

        Public Property AllowDragOut() As Boolean
            Get
                Return myAllowDragOut
            End Get
            Set(ByVal value As Boolean)
                myAllowDragOut = value
            End Set
        End Property

        Public Property DragsRealtime() As Boolean
            Get
                Return myDragsRealtime
            End Get
            Set(ByVal value As Boolean)
                myDragsRealtime = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the reference as given.
        ''' </summary>
        Public Property NewLinkPrototype() As GoObject
            Get
                Return myNewLinkPrototype
            End Get
            Set(ByVal value As GoObject)
                myNewLinkPrototype = value
            End Set
        End Property

#End Region

#Region " Picking, snapping, transactions "

        ''' <summary>The topmost object at p among the document's and/or the view's layers.</summary>
        Public Overridable Function PickObject(ByVal doc As Boolean, ByVal view As Boolean, ByVal p As PointF, ByVal selectableOnly As Boolean) As GoObject
            ' Passes no exclusion set, so no object is skipped on that ground.
            Return PickObjectExcluding(doc, view, p, selectableOnly, Nothing)
        End Function

        Public Function PickObjectExcluding(ByVal doc As Boolean, ByVal view As Boolean, ByVal p As PointF, ByVal selectableOnly As Boolean, ByVal excluded As IGoCollection) As GoObject
            ' Layers are walked from the last to the first, and the first hit returns, so the
            ' topmost layer wins.
            For Each layer As GoLayer In myLayers.Backwards
                ' The doc and view flags filter layers by where they live. With both false, no
                ' layer is searched and the result is Nothing.
                If (layer.IsInDocument AndAlso Not doc) OrElse (layer.IsInView AndAlso Not view) Then Continue For
                If Not layer.CanViewObjects() Then Continue For
                ' Within a layer, objects are also walked from last to first.
                For Each obj As GoObject In layer.Backwards
                    If excluded IsNot Nothing AndAlso excluded.Contains(obj) Then Continue For
                    ' Handles are skipped only in selectable-only picks. An unrestricted pick can
                    ' return a handle.
                    If TypeOf obj Is GoHandle AndAlso selectableOnly Then Continue For
                    If Not obj.CanView() OrElse Not obj.ContainsPoint(p) Then Continue For
                    ' A hit that cannot be selected does not stop the search, so a selectable
                    ' object beneath it can still be found.
                    If selectableOnly Then
                        If obj.CanSelect() Then Return obj
                    Else
                        ' For an unrestricted pick, a hit group is asked for its innermost part at
                        ' p. The group itself is returned when that call finds nothing.
                        Dim g As GoGroup = TryCast(obj, GoGroup)
                        If g IsNot Nothing Then
                            Dim inner As GoObject = g.PickObject(p, False)
                            If inner IsNot Nothing Then Return inner
                        End If
                        Return obj
                    End If
                Next
            Next
            ' Reached when no searched layer has a viewable object containing p.
            Return Nothing
        End Function

        Public Overridable Function SnapPoint(ByVal p As PointF, ByVal obj As GoObject) As PointF
            ' Without a background grid, the point comes back unchanged.
            If myBackgroundGrid Is Nothing Then Return p
            Return myBackgroundGrid.FindNearestGridPoint(p, obj)
        End Function

        ''' <summary>
        ''' Returns whatever the document's StartTransaction returns.
        ''' </summary>
        Public Overridable Function StartTransaction() As Boolean
            Return Document.StartTransaction()
        End Function

#End Region

#Region " Painting "

        ''' <summary>Paints the paper, then every layer bottom to top, within clip.</summary>
        Public Overridable Sub PaintView(ByVal g As Graphics, ByVal clip As RectangleF)
            ' The quality settings are applied first, so the paper fill and every layer are drawn
            ' with them.
            g.SmoothingMode = mySmoothingMode
            g.TextRenderingHint = myTextRenderingHint
            g.InterpolationMode = myInterpolationMode
            g.CompositingQuality = myCompositingQuality
            g.PixelOffsetMode = myPixelOffsetMode
            PaintPaperColor(g, clip)
            ' Layers paint in collection order, so later layers cover earlier ones, which is the
            ' reverse of the order PickObjectExcluding searches.
            For Each layer As GoLayer In myLayers
                layer.Paint(g, Me, clip)
            Next
        End Sub

        Public Overridable Sub PaintPaperColor(ByVal g As Graphics, ByVal rect As RectangleF)
            ' The color falls back from the document's paper color, to the control's BackColor, to
            ' white. Color.Transparent is not equal to Color.Empty, so a transparent paper color
            ' is kept.
            Dim c As Color = Color.Empty
            If myDocument IsNot Nothing Then c = myDocument.PaperColor
            If c = Color.Empty Then c = BackColor
            If c = Color.Empty Then c = Color.White
            Using b As New SolidBrush(c)
                g.FillRectangle(b, rect)
            End Using
        End Sub

        ''' <summary>
        ''' Paints the scroll margins around the display rectangle, with an arrow on each side
        ''' that can scroll.
        ''' </summary>
        Public Overridable Sub PaintBorder(ByVal g As Graphics, ByVal rect As Rectangle)
            ' Returns without drawing anything when neither margin is positive.
            Dim bw As Integer = myBorderSize.Width, bh As Integer = myBorderSize.Height
            If bw <= 0 AndAlso bh <= 0 Then Return
            ' The whole rect is filled first, and the arrows are drawn on top of that fill.
            Using b As New SolidBrush(myScrollMarginBackgroundColor)
                g.FillRectangle(b, rect)
            End Using
            Dim d As Rectangle = DisplayRectangle
            Using f As New SolidBrush(myScrollMarginForegroundColor)
                ' The centre of rect. Every arrow is centred on it along its side.
                Dim cx As Integer = rect.X + rect.Width \ 2, cy As Integer = rect.Y + rect.Height \ 2
                ' An arrow is drawn only when its side can scroll and the margin is wider than 2
                ' pixels. CanScroll gets False for the top or left arrow, True for the bottom or
                ' right arrow, and True as its second argument for vertical.
                If myShowsVerticalScrollButtons AndAlso bh > 2 Then
                    ' Example: with bh 16, rect.Y 0 and cx 200, the top arrow's base runs from
                    ' (192, 14) to (208, 14) and its tip is at (200, 2), so it points up.
                    If CanScroll(False, True) Then g.FillPolygon(f, New Point() {New Point(cx - bh \ 2, rect.Y + bh - 2), New Point(cx + bh \ 2, rect.Y + bh - 2), New Point(cx, rect.Y + 2)})
                    If CanScroll(True, True) Then g.FillPolygon(f, New Point() {New Point(cx - bh \ 2, rect.Bottom - bh + 2), New Point(cx + bh \ 2, rect.Bottom - bh + 2), New Point(cx, rect.Bottom - 2)})
                End If
                If myShowsHorizontalScrollButtons AndAlso bw > 2 Then
                    ' Example: with bw 16, rect.X 0 and cy 100, the left arrow's base runs from
                    ' (14, 92) to (14, 108) and its tip is at (2, 100), so it points left.
                    If CanScroll(False, False) Then g.FillPolygon(f, New Point() {New Point(rect.X + bw - 2, cy - bw \ 2), New Point(rect.X + bw - 2, cy + bw \ 2), New Point(rect.X + 2, cy)})
                    If CanScroll(True, False) Then g.FillPolygon(f, New Point() {New Point(rect.Right - bw + 2, cy - bw \ 2), New Point(rect.Right - bw + 2, cy + bw \ 2), New Point(rect.Right - 2, cy)})
                End If
            End Using
        End Sub

        ''' <summary>Renews the handles of the objects that changed since the last paint.</summary>
        Public Sub UpdateDelayedSelectionHandles()
            ' Does nothing when no bounds change has been queued by SafeOnDocumentChanged.
            If myUpdateHandles Is Nothing OrElse myUpdateHandles.Count = 0 Then Return
            ' The loop runs over a snapshot, and the queue is emptied first. Any object queued
            ' while handles are rebuilt stays for the next call and does not disturb this loop.
            Dim objs As Object() = myUpdateHandles.ToArray()
            myUpdateHandles.Clear()
            For Each obj As GoObject In objs
                ' Objects deselected since they were queued are dropped without handle work.
                If mySelection.Contains(obj) Then
                    Dim so As GoObject = obj.SelectionObject
                    ' Old handles are removed through the SelectionObject before new ones are
                    ' added, so one object does not end up with two sets.
                    If so IsNot Nothing Then so.RemoveSelectionHandles(mySelection)
                    mySelection.AddHandles(obj)
                End If
            Next
        End Sub

        ''' <summary>Brings the handles up to date; the image is painted on the next request.</summary>
        Public Sub UpdateView()
            ' Only the handles are renewed here. No image is drawn.
            UpdateDelayedSelectionHandles()
        End Sub

        ''' <summary>
        ''' Gif maps to 1, Png to 2, and everything else, Nothing included, to 3. The Guid is
        ''' compared, so any ImageFormat instance carrying the same format id matches.
        ''' </summary>
        Public Shared Function StoreImageFormat(ByVal f As ImageFormat) As Integer
            If f Is Nothing Then Return 3
            If f.Guid = ImageFormat.Gif.Guid Then Return 1
            If f.Guid = ImageFormat.Png.Guid Then Return 2
            Return 3
        End Function

#End Region

#Region " Event raisers "

        ''' <summary>
        ''' Passes the document's changes on as DocumentChanged and queues the handles of changed
        ''' selected objects for renewal.
        ''' </summary>
        Friend Sub SafeOnDocumentChanged(ByVal sender As Object, ByVal e As GoChangedEventArgs)
            ' A bounds change of an object is queued for every selected object on its parent
            ' chain, itself included. A moved child therefore renews the handles of its selected
            ' group.
            If e.Hint = GoDocument.ChangedObject AndAlso e.SubHint = GoObject.ChangedBounds Then
                Dim obj As GoObject = e.GoObject
                While obj IsNot Nothing
                    If mySelection IsNot Nothing AndAlso mySelection.Contains(obj) Then
                        ' The queue is created lazily, on the first change that needs it.
                        If myUpdateHandles Is Nothing Then myUpdateHandles = New ArrayList()
                        ' The Contains check keeps each object in the queue once, however many
                        ' changes arrive before UpdateDelayedSelectionHandles.
                        If Not myUpdateHandles.Contains(obj) Then myUpdateHandles.Add(obj)
                    End If
                    obj = obj.Parent
                End While
            ElseIf e.Hint = GoDocument.RemovedLayerObject AndAlso mySelection IsNot Nothing Then
                Dim obj As GoObject = e.GoObject
                ' An object removed from its layer is also dropped from the selection, so no
                ' handles stay for it.
                If obj IsNot Nothing AndAlso mySelection.Contains(obj) Then mySelection.Remove(obj)
            End If
            ' DocumentChanged is raised for every change, whichever branch ran.
            RaiseEvent DocumentChanged(Me, e)
        End Sub

        Public Sub RaiseSelectionStarting()
            RaiseEvent SelectionStarting(Me, EventArgs.Empty)
        End Sub

        Public Sub RaiseSelectionFinished()
            RaiseEvent SelectionFinished(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' The same args object goes to every handler, so the caller can read Cancel afterwards.
        ''' </summary>
        Public Sub RaiseSelectionDeleting(ByVal e As CancelEventArgs)
            RaiseEvent SelectionDeleting(Me, e)
        End Sub

        Public Sub RaiseSelectionDeleted()
            RaiseEvent SelectionDeleted(Me, EventArgs.Empty)
        End Sub

        Public Sub RaiseSelectionMoved()
            RaiseEvent SelectionMoved(Me, EventArgs.Empty)
        End Sub

        Public Sub RaiseSelectionCopied()
            RaiseEvent SelectionCopied(Me, EventArgs.Empty)
        End Sub

        Public Sub RaiseClipboardCopied()
            RaiseEvent ClipboardCopied(Me, EventArgs.Empty)
        End Sub

        Public Sub RaiseClipboardPasted()
            RaiseEvent ClipboardPasted(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Each raise wraps the object in a new GoSelectionEventArgs.
        ''' </summary>
        Public Sub RaiseObjectGotSelection(ByVal obj As GoObject)
            RaiseEvent ObjectGotSelection(Me, New GoSelectionEventArgs(obj))
        End Sub

        Public Sub RaiseObjectLostSelection(ByVal obj As GoObject)
            RaiseEvent ObjectLostSelection(Me, New GoSelectionEventArgs(obj))
        End Sub

        Public Sub RaiseObjectResized(ByVal obj As GoObject)
            RaiseEvent ObjectResized(Me, New GoSelectionEventArgs(obj))
        End Sub

        Public Sub RaiseLinkCreated(ByVal obj As GoObject)
            RaiseEvent LinkCreated(Me, New GoSelectionEventArgs(obj))
        End Sub

        Public Sub RaiseLinkRelinked(ByVal obj As GoObject)
            RaiseEvent LinkRelinked(Me, New GoSelectionEventArgs(obj))
        End Sub

        Public Sub RaiseObjectSingleClicked(ByVal obj As GoObject, ByVal evt As GoInputEventArgs)
            RaiseEvent ObjectSingleClicked(Me, New GoObjectEventArgs(obj, evt))
        End Sub

        Public Sub RaiseObjectDoubleClicked(ByVal obj As GoObject, ByVal evt As GoInputEventArgs)
            RaiseEvent ObjectDoubleClicked(Me, New GoObjectEventArgs(obj, evt))
        End Sub

        Public Sub RaiseObjectContextClicked(ByVal obj As GoObject, ByVal evt As GoInputEventArgs)
            RaiseEvent ObjectContextClicked(Me, New GoObjectEventArgs(obj, evt))
        End Sub

        Public Sub RaiseBackgroundSingleClicked(ByVal evt As GoInputEventArgs)
            ' Unlike the other raisers, this one goes through an overridable method, so a subclass
            ' can change the single-click behaviour.
            OnBackgroundSingleClicked(evt)
        End Sub

        Protected Overridable Sub OnBackgroundSingleClicked(ByVal evt As GoInputEventArgs)
            RaiseEvent BackgroundSingleClicked(Me, evt)
        End Sub

        Public Sub RaiseBackgroundDoubleClicked(ByVal evt As GoInputEventArgs)
            RaiseEvent BackgroundDoubleClicked(Me, evt)
        End Sub

        Public Sub RaiseBackgroundContextClicked(ByVal evt As GoInputEventArgs)
            RaiseEvent BackgroundContextClicked(Me, evt)
        End Sub

        Public Sub RaiseBackgroundSelectionDropped(ByVal evt As GoInputEventArgs)
            RaiseEvent BackgroundSelectionDropped(Me, evt)
        End Sub

        Public Sub RaiseBackgroundSelectionDropReject(ByVal evt As GoInputEventArgs)
            RaiseEvent BackgroundSelectionDropReject(Me, evt)
        End Sub

        Public Sub RaiseObjectSelectionDropReject(ByVal e As GoObjectEventArgs)
            RaiseEvent ObjectSelectionDropReject(Me, e)
        End Sub

        ''' <summary>
        ''' Public and overridable. This method itself raises the event.
        ''' </summary>
        Public Overridable Sub OnObjectSelectionDropped(ByVal e As GoObjectEventArgs)
            RaiseEvent ObjectSelectionDropped(Me, e)
        End Sub

        Public Sub RaiseObjectEnterLeave(ByVal from As GoObject, ByVal [to] As GoObject, ByVal evt As GoInputEventArgs)
            RaiseEvent ObjectEnterLeave(Me, New GoObjectEnterLeaveEventArgs(from, [to], evt))
        End Sub

        Public Sub RaisePropertyChangedEvent(ByVal name As String)
            ' Used by the property setters above, and by LoadView with "Document".
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub

        Protected Sub RaiseUpdated()
            RaiseEvent Updated(Me, EventArgs.Empty)
        End Sub

        Protected Sub RaiseSessionStarted()
            RaiseEvent SessionStarted(Me, EventArgs.Empty)
        End Sub

#End Region

#Region " Web properties "

        ''' <summary>The ClientID reduced to letters, digits and underscores.</summary>
        <Browsable(False)> _
        Public ReadOnly Property SafeID() As String
            Get
                ' The result is cached once it is non-empty. An empty ClientID leaves it empty and
                ' is retried on the next read.
                If String.IsNullOrEmpty(mySafeID) Then
                    Dim id As String = ClientID
                    If id Is Nothing Then id = ""
                    Dim sb As New System.Text.StringBuilder()
                    For Each c As Char In id
                        ' Characters outside ASCII letters, digits and underscore are dropped, not
                        ' replaced. Example: "ctl00$Main$view" becomes "ctl00Mainview".
                        If (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "a"c AndAlso c <= "z"c) OrElse (c >= "0"c AndAlso c <= "9"c) OrElse c = "_"c Then sb.Append(c)
                    Next
                    mySafeID = sb.ToString()
                End If
                Return mySafeID
            End Get
        End Property

        Public Property SessionViewID() As String
            Get
                Return mySessionViewID
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as an empty string, so the Length check in MakeSessionViewID
                ' always has a string to test.
                mySessionViewID = If(value, "")
            End Set
        End Property

        <Category("Behavior"), DefaultValue("GoWebImage.aspx")> _
        Public Property ImagePage() As String
            Get
                Return myImagePage
            End Get
            Set(ByVal value As String)
                myImagePage = value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(False)> _
        Public Overridable Property NoPost() As Boolean
            Get
                Return myNoPost
            End Get
            Set(ByVal value As Boolean)
                myNoPost = value
            End Set
        End Property

        <Browsable(False)> _
        Public Property ImageFormat() As ImageFormat
            Get
                Return myImageFormat
            End Get
            Set(ByVal value As ImageFormat)
                ' Nothing is ignored, so the previous format stays.
                If value IsNot Nothing Then myImageFormat = value
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DataRenderer() As GoViewDataRenderer
            Get
                Return myDataRenderer
            End Get
        End Property

        ''' <summary>The current mouse tool; Nothing goes back to the default tool.</summary>
        <Browsable(False)> _
        Public Property Tool() As IGoTool
            Get
                Return myTool
            End Get
            Set(ByVal value As IGoTool)
                ' Nothing selects the default tool. Setting the current tool again does nothing.
                If value Is Nothing Then value = myDefaultTool
                If value Is myTool Then Return
                Dim old As IGoTool = myTool
                ' The field is switched before old.Stop runs, so during Stop, Tool already returns
                ' the new tool. Start runs last.
                myTool = value
                If old IsNot Nothing Then old.Stop()
                If value IsNot Nothing Then value.Start()
            End Set
        End Property

        <Browsable(False)> _
        Public Property DefaultTool() As IGoTool
            Get
                Return myDefaultTool
            End Get
            Set(ByVal value As IGoTool)
                myDefaultTool = value
            End Set
        End Property

        ''' <summary>
        ''' Each list is created with its default tools only while it is Nothing. The order of the
        ''' Add calls sets each list's order.
        ''' </summary>
        Private Sub EnsureToolLists()
            If myMouseDownTools Is Nothing Then
                myMouseDownTools = New ArrayList()
                myMouseDownTools.Add(New GoToolAction(Me))
                myMouseDownTools.Add(New GoToolResizing(Me))
            End If
            If myMouseMoveTools Is Nothing Then
                myMouseMoveTools = New ArrayList()
                myMouseMoveTools.Add(New GoToolRelinking(Me))
                myMouseMoveTools.Add(New GoToolLinking(Me))
                myMouseMoveTools.Add(New GoToolDragging(Me))
                myMouseMoveTools.Add(New GoToolRubberBanding(Me))
            End If
            If myMouseUpTools Is Nothing Then
                myMouseUpTools = New ArrayList()
                myMouseUpTools.Add(New GoToolSelecting(Me))
            End If
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property MouseDownTools() As IList
            Get
                ' Creates the default lists on first access, so callers never get Nothing.
                EnsureToolLists()
                Return myMouseDownTools
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property MouseMoveTools() As IList
            Get
                EnsureToolLists()
                Return myMouseMoveTools
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property MouseUpTools() As IList
            Get
                EnsureToolLists()
                Return myMouseUpTools
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ToolTipText() As String
            Get
                ' Returns the control's ToolTip text.
                Return ToolTip
            End Get
        End Property

        ''' <summary>
        ''' Stored in myBorderSize, which DisplayRectangle and PaintBorder read. Setting it does not
        ''' recompute a DisplayRectangle already stored.
        ''' </summary>
        Public Property ScrollMarginSize() As Size
            Get
                Return myBorderSize
            End Get
            Set(ByVal value As Size)
                myBorderSize = value
            End Set
        End Property

        Public Property ScrollMarginToolTip() As String
            Get
                Return myScrollMarginToolTip
            End Get
            Set(ByVal value As String)
                myScrollMarginToolTip = value
            End Set
        End Property

        Public Property ShowsHorizontalScrollButtons() As Boolean
            Get
                Return myShowsHorizontalScrollButtons
            End Get
            Set(ByVal value As Boolean)
                myShowsHorizontalScrollButtons = value
            End Set
        End Property

        Public Property ShowsVerticalScrollButtons() As Boolean
            Get
                Return myShowsVerticalScrollButtons
            End Get
            Set(ByVal value As Boolean)
                myShowsVerticalScrollButtons = value
            End Set
        End Property

        ''' <summary>
        ''' View units. ScrollLine converts them to document units.
        ''' </summary>
        Public Property ScrollSmallChange() As Size
            Get
                Return myScrollSmallChange
            End Get
            Set(ByVal value As Size)
                myScrollSmallChange = value
            End Set
        End Property

        Public Property AutoPanRegion() As Size
            Get
                Return myAutoPanRegion
            End Get
            Set(ByVal value As Size)
                myAutoPanRegion = value
            End Set
        End Property

        <Browsable(False)> _
        Public Property FirstInput() As GoInputEventArgs
            Get
                Return myFirstInput
            End Get
            Set(ByVal value As GoInputEventArgs)
                myFirstInput = value
            End Set
        End Property

        <Browsable(False)> _
        Public Property LastInput() As GoInputEventArgs
            Get
                Return myLastInput
            End Get
            Set(ByVal value As GoInputEventArgs)
                myLastInput = value
            End Set
        End Property

        Public Property ScriptFile() As String
            Get
                Return myScriptFile
            End Get
            Set(ByVal value As String)
                myScriptFile = value
            End Set
        End Property

        Public Property CssFile() As String
            Get
                Return myCssFile
            End Get
            Set(ByVal value As String)
                myCssFile = value
            End Set
        End Property

#End Region

#Region " Web methods "

        ''' <summary>The key of this view in the session's view table.</summary>
        Public Function MakeSessionViewID() As String
            ' A new ID is built only when none is set and a Page exists. A previously set ID is
            ' kept.
            If SessionViewID.Length = 0 AndAlso Page IsNot Nothing Then
                ' stable across requests of one page: the page's path and the control's UniqueID
                Dim sb As New System.Text.StringBuilder()
                ' Falls back to the page type's name when the path is Nothing. Characters that are
                ' not ASCII letters or digits become underscores. Example: "~/Edit.aspx" with
                ' UniqueID "ctl00$view" gives "__Edit_aspx_ctl00_view".
                For Each c As Char In If(Page.AppRelativeVirtualPath, Page.GetType().Name) & "_" & UniqueID
                    sb.Append(If(Char.IsLetterOrDigit(c) AndAlso AscW(c) < 128, c, "_"c))
                Next
                SessionViewID = sb.ToString()
            End If
            ' Called on every call, also when the ID was already set.
            GenerateUniqueSessionViewID()
            Return SessionViewID
        End Function

        ''' <summary>Takes over the state of the copy kept in the session.</summary>
        Public Overridable Sub LoadView(ByVal saved As GoView)
            ' Nothing leaves this view as it is.
            If saved Is Nothing Then Return
            ' Unhooks the current document before adopting the saved one, so only the saved
            ' document reports changes to this view.
            If myDocument IsNot Nothing Then RemoveHandler myDocument.Changed, myDocChangedEventHandler
            myDocument = saved.myDocument
            AddHandler myDocument.Changed, myDocChangedEventHandler
            myLayers = saved.myLayers
            myBackgroundLayer = saved.myBackgroundLayer
            myBackgroundGrid = saved.myBackgroundGrid
            mySheet = saved.mySheet
            mySheetStyle = saved.mySheetStyle
            mySelection = saved.mySelection
            myOrigin = saved.myOrigin
            myHorizScale = saved.myHorizScale
            myVertScale = saved.myVertScale
            mySessionViewID = saved.mySessionViewID
            myRenderCount = saved.myRenderCount
            myFirstInput = saved.myFirstInput
            myLastInput = saved.myLastInput
            myDefaultTool = saved.myDefaultTool
            myTool = saved.myTool
            myMouseDownTools = saved.myMouseDownTools
            myMouseMoveTools = saved.myMouseMoveTools
            myMouseUpTools = saved.myMouseUpTools
            ' The tools were made for the saved view. Pointing them at Me makes their work act on
            ' this instance.
            For Each t As IGoTool In New IGoTool() {myDefaultTool, myTool}
                If t IsNot Nothing Then t.View = Me
            Next
            For Each l As IList In New IList() {myMouseDownTools, myMouseMoveTools, myMouseUpTools}
                If l IsNot Nothing Then
                    For Each t As IGoTool In l
                        t.View = Me
                    Next
                End If
            Next
            ' Only "Document" is announced, although scale, position and selection were replaced
            ' as well.
            RaisePropertyChangedEvent("Document")
        End Sub

        ''' <summary>
        ''' Handles a request from the browser script: "x"/"y" view point, "b" buttons,
        ''' "m" modifiers (Shift 1, Control 2, Alt 4), "dbl", "d" wheel delta, "k" key, and "e" the
        ''' kind: down, move, up, click, wheel, key, cancel or evt (with "n" the event name).
        ''' </summary>
        Public Overridable Sub RaisePostBackEvent(ByVal evtargs As String) Implements IPostBackEventHandler.RaisePostBackEvent
            ' Nothing means no request. Even Updated is not raised.
            If evtargs Is Nothing Then Return
            Dim raw As Hashtable = GetPostBackEventParams(evtargs)
            Dim params As New Hashtable()
            ' Keys and values are URL-decoded. A key that decodes to one already present
            ' overwrites the earlier value.
            For Each de As DictionaryEntry In raw
                params(System.Web.HttpUtility.UrlDecode(CStr(de.Key))) = System.Web.HttpUtility.UrlDecode(CStr(de.Value))
            Next
            Dim kind As String = CStr(params("e"))
            Dim disp As Rectangle = DisplayRectangle ' the conversions read the field it sets
            ' A missing or unparseable coordinate becomes 0.
            Dim vp As New Point(SafeParse(CStr(params("x")), 0), SafeParse(CStr(params("y")), 0))
            Dim evt As New GoInputEventArgs()
            evt.ViewPoint = vp
            evt.DocPoint = ConvertViewToDoc(vp)
            evt.Modifiers = SafeParse(CStr(params("m")), 0)
            ' Buttons default to the left button when "b" is missing.
            evt.Buttons = CType(SafeParse(CStr(params("b")), CInt(System.Windows.Forms.MouseButtons.Left)), System.Windows.Forms.MouseButtons)
            ' Only the exact text "1" counts as a double click.
            evt.DoubleClick = (CStr(params("dbl")) = "1")
            evt.Delta = SafeParse(CStr(params("d")), 0)
            evt.Key = SafeParse(CStr(params("k")), 0)
            Select Case kind
                Case "down"
                    myFirstInput = evt
                    myLastInput = evt
                    ' A press starts a gesture, so first and last input are the same event. A
                    ' press in the scroll margin is consumed by HandleScroll and reaches no tool.
                    If Not HandleScroll(vp, vp, evt.Control, evt.Shift, evt.Alt) Then DoMouseDown()
                Case "move"
                    myLastInput = evt
                    DoMouseMove()
                Case "up"
                    myLastInput = evt
                    DoMouseUp()
                Case "click"
                    ' A click carries its start point in "sx" and "sy", which default to the end
                    ' point. The whole gesture is replayed at once.
                    Dim sx As Integer = SafeParse(CStr(params("sx")), vp.X), sy As Integer = SafeParse(CStr(params("sy")), vp.Y)
                    Dim down As New GoInputEventArgs(evt)
                    down.ViewPoint = New Point(sx, sy)
                    down.DocPoint = ConvertViewToDoc(down.ViewPoint)
                    myFirstInput = down
                    myLastInput = down
                    ' Example: sx 10, sy 10, x 50 and y 10 give a down at (10, 10), then a move
                    ' and an up at (50, 10). When start equals end, the move is skipped.
                    If Not HandleScroll(down.ViewPoint, vp, evt.Control, evt.Shift, evt.Alt) Then
                        DoMouseDown()
                        myLastInput = evt
                        If down.ViewPoint <> vp Then DoMouseMove()
                        DoMouseUp()
                    End If
                Case "wheel"
                    myLastInput = evt
                    DoWheel(evt)
                Case "key"
                    myLastInput = evt
                    DoKeyDown()
                Case "cancel"
                    DoCancelMouse()
                ' A named event at the view point, handled by HandleEvent.
                Case "evt"
                    HandleEvent(CStr(params("n")), vp)
                ' Unknown kinds, and a missing "e", go to the data renderer with both the raw
                ' string and the decoded table.
                Case Else
                    If myDataRenderer IsNot Nothing Then myDataRenderer.HandleClientRequest(evtargs, params)
            End Select
            ' Raised after every handled kind, including unknown ones.
            RaiseUpdated()
        End Sub

        ''' <summary>A request without a page: only the Load handlers run.</summary>
        Public Overridable Sub OnNoPostLoad()
            ' an overview's copy carries its own copy of the observed view: use the session's
            Dim ov As GoOverview = TryCast(Me, GoOverview)
            ' Runs only when an HttpContext with a session exists.
            If ov IsNot Nothing AndAlso ov.Observed IsNot Nothing AndAlso System.Web.HttpContext.Current IsNot Nothing AndAlso System.Web.HttpContext.Current.Session IsNot Nothing Then
                ' Looked up by the observed view's session key. When the table has no such entry,
                ' the overview keeps its own copy.
                Dim obs As GoView = TryCast(GetSessionViewsTable()(ov.Observed.MakeSessionViewID()), GoView)
                If obs IsNot Nothing Then ov.Observed = obs
            End If
            ' Calls the base class OnLoad directly, so the Load handlers run without a page cycle.
            MyBase.OnLoad(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Invokes method name on target with (target, EventArgs) when prefix is Nothing or the
        ''' target type's name; non-Nothing when handled.
        ''' </summary>
        Public Function TryEvent(ByVal target As Object, ByVal prefix As String, ByVal name As String, ByVal docPt As PointF) As Object
            ' Nothing is returned for no target or no name, and also when the type test or the
            ' method lookup fails.
            If target Is Nothing OrElse String.IsNullOrEmpty(name) Then Return Nothing
            Dim t As Type = target.GetType()
            ' The whole base-type chain is checked by simple name. Example: prefix "GoNode"
            ' accepts any type derived from a type named GoNode.
            If prefix IsNot Nothing Then
                Dim tt As Type = t
                Dim ok As Boolean = False
                While tt IsNot Nothing
                    If tt.Name = prefix Then ok = True
                    tt = tt.BaseType
                End While
                If Not ok Then Return Nothing
            End If
            Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
            ' Only a method taking exactly (Object, EventArgs) is found, whatever its visibility
            ' or whether it is static. Private methods declared on base types are not returned by
            ' GetMethod.
            Dim m As Reflection.MethodInfo = t.GetMethod(name, flags, Nothing, New Type() {GetType(Object), GetType(EventArgs)}, Nothing)
            If m Is Nothing Then Return Nothing
            ' The target is passed as sender, and the method's own return value is discarded. An
            ' exception thrown inside arrives wrapped in a TargetInvocationException.
            m.Invoke(target, New Object() {target, EventArgs.Empty})
            Return target
        End Function

        Public Sub ScrollLine(ByVal dx As Single, ByVal dy As Single)
            ' dx and dy count lines. Example: a small change of (20, 20) at scale 1 and dx = 1
            ' moves right by 20 document units, if ConvertViewToDoc leaves sizes unchanged at
            ' scale 1.
            Dim s As SizeF = ConvertViewToDoc(myScrollSmallChange)
            Dim p As PointF = DocPosition
            ' The DocPosition setter limits the result, so scrolling past the edge stops there.
            DocPosition = New PointF(p.X + dx * s.Width, p.Y + dy * s.Height)
        End Sub

        Public Sub ScrollPage(ByVal dx As Single, ByVal dy As Single)
            ' dx and dy count whole extents. Example: a 400-unit-wide extent with dx 0.5 moves
            ' right by 200.
            Dim s As SizeF = DocExtentSize
            Dim p As PointF = DocPosition
            DocPosition = New PointF(p.X + dx * s.Width, p.Y + dy * s.Height)
        End Sub

        ''' <summary>Replaces the first mouse tool of toolType in the three lists; returns the old one.</summary>
        Public Function ReplaceMouseTool(ByVal toolType As Type, ByVal newTool As IGoTool) As IGoTool
            Dim found As IGoTool = Nothing
            ' Read through the properties, so the default lists exist before the search.
            For Each l As IList In New IList() {MouseDownTools, MouseMoveTools, MouseUpTools}
                For i As Integer = 0 To l.Count - 1
                    ' Only the exact type matches, not subclasses. In each list only the first
                    ' match is changed.
                    If l(i).GetType() Is toolType Then
                        ' The first tool found, in list order down, move, up, is the one returned.
                        If found Is Nothing Then found = CType(l(i), IGoTool)
                        ' Nothing removes the tool. The Exit For right after keeps the shifted
                        ' indexes from being used.
                        If newTool Is Nothing Then
                            l.RemoveAt(i)
                        Else
                            ' The same newTool instance may end up in several lists.
                            l(i) = newTool
                        End If
                        Exit For
                    End If
                Next
            Next
            Return found
        End Function

        ''' <summary>Copies the session clipboard document into Document.</summary>
        Public Overridable Function PasteFromClipboard() As GoCopyDictionary
            Dim ctx As System.Web.HttpContext = System.Web.HttpContext.Current
            ' Nothing is returned without a request context, without a session, or when the
            ' session holds no clipboard document.
            If ctx Is Nothing OrElse ctx.Session Is Nothing Then Return Nothing
            Dim clip As GoDocument = TryCast(ctx.Session("MimeVex.GoWeb.Clipboard"), GoDocument)
            If clip Is Nothing Then Return Nothing
            ' The clipboard's layers are merged into Document before copying, so the copied
            ' objects have layers to go into.
            Document.MergeLayersFrom(clip)
            Dim coll As New GoCollection()
            coll.AddRange(clip)
            ' Copies all top-level clipboard objects with a zero offset and returns the copy
            ' dictionary from CopyFromCollection.
            Return Document.CopyFromCollection(coll, False, False, New SizeF(), Nothing)
        End Function

        ''' <summary>.NET cursor names to CSS cursor names.</summary>
        Public Function StandardizeCursorName(ByVal name As String) As String
            If name Is Nothing Then Return Nothing
            ' Matching ignores case. Unknown names come back unchanged, casing included. Example:
            ' "Hand" gives "pointer", and "MyCursor" stays "MyCursor".
            Select Case name.ToLowerInvariant()
                Case "hand"
                    Return "pointer"
                Case "sizeall"
                    Return "move"
                Case "arrow"
                    Return "default"
                Case "ibeam"
                    Return "text"
                Case "waitcursor"
                    Return "wait"
                Case "help"
                    Return "help"
                Case "cross"
                    Return "crosshair"
                Case "sizens"
                    Return "n-resize"
                Case "sizewe"
                    Return "e-resize"
                Case "sizenwse"
                    Return "nw-resize"
                Case "sizenesw"
                    Return "ne-resize"
                Case "no"
                    Return "not-allowed"
                Case Else
                    Return name
            End Select
        End Function

        Public Shared Function SafeParse(ByVal s As String, ByVal def As Integer) As Integer
            Dim v As Integer
            ' Invariant culture with leading and trailing white space and a leading sign allowed.
            ' Decimals such as "12.5", overflowing values and Nothing give def.
            If s IsNot Nothing AndAlso Integer.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, v) Then Return v
            Return def
        End Function

        Public Shared Function SafeParseF(ByVal s As String, ByVal def As Single) As Single
            Dim v As Single
            ' The Float style allows a decimal point and an exponent but no group separator, so
            ' "1,5" gives def.
            If s IsNot Nothing AndAlso Single.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, v) Then Return v
            Return def
        End Function

#End Region

        ''' <summary>
        ''' Dragging out starts allowed.
        ''' </summary>
        Private myAllowDragOut As Boolean = True

    End Class

End Namespace

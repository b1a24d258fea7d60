#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext

#End Region

Namespace GoWeb
Partial Public Class GoView
    Inherits System.Web.UI.WebControls.WebControl
    Implements IPostBackEventHandler, ISerializable, IGoLayerCollectionContainer, IGoLayerAbilities

#Region " Serialization "

    ''' <summary>
    ''' Every key read here must match a name written when the view was serialized. A missing key
    ''' makes GetValue throw.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        myBorderSize = CType(info.GetValue("myBorderSize", GetType(Size)), Size)
        myScrollMarginBackgroundColor = CType(info.GetValue("myScrollMarginBackgroundColor", GetType(Color)), Color)
        myScrollMarginForegroundColor = CType(info.GetValue("myScrollMarginForegroundColor", GetType(Color)), Color)
        myShowsVerticalScrollButtons = CType(info.GetValue("myShowsVerticalScrollButtons", GetType(Boolean)), Boolean)
        myShowsHorizontalScrollButtons = CType(info.GetValue("myShowsHorizontalScrollButtons", GetType(Boolean)), Boolean)
        myScrollMarginToolTip = CType(info.GetValue("myScrollMarginToolTip", GetType(String)), String)
        myDataRenderer = CType(info.GetValue("myDataRenderer", GetType(GoViewDataRenderer)), GoViewDataRenderer)
        myScriptFile = CType(info.GetValue("myScriptFile", GetType(String)), String)
        myCssFile = CType(info.GetValue("myCssFile", GetType(String)), String)
        myAlt = CType(info.GetValue("myAlt", GetType(String)), String)
        myImagePage = CType(info.GetValue("myImagePage", GetType(String)), String)
        ' The image format is stored as an Int32 code and mapped back through LoadImageFormat, not
        ' stored as an ImageFormat object.
        myImageFormat = GoView.LoadImageFormat(CType(info.GetValue("myImageFormat", GetType(Int32)), Int32))
        myNoPost = CType(info.GetValue("myNoPost", GetType(Boolean)), Boolean)
        mySessionViewID = CType(info.GetValue("mySessionViewID", GetType(String)), String)
        myRenderCount = CType(info.GetValue("myRenderCount", GetType(Int32)), Int32)
        mySafeID = CType(info.GetValue("mySafeID", GetType(String)), String)

        myDocument = CType(info.GetValue("myDocument", GetType(GoDocument)), GoDocument)
        mySelection = CType(info.GetValue("mySelection", GetType(GoSelection)), GoSelection)
        myMaximumSelectionCount = CType(info.GetValue("myMaximumSelectionCount", GetType(Int32)), Int32)
        mySelectInRectangleStyle = CType(info.GetValue("mySelectInRectangleStyle", GetType(GoPickInRectangleStyle)), GoPickInRectangleStyle)
        myPrimarySelectionColor = CType(info.GetValue("myPrimarySelectionColor", GetType(Color)), Color)
        mySecondarySelectionColor = CType(info.GetValue("mySecondarySelectionColor", GetType(Color)), Color)
        myNoFocusSelectionColor = CType(info.GetValue("myNoFocusSelectionColor", GetType(Color)), Color)
        myResizeHandleSize = CType(info.GetValue("myResizeHandleSize", GetType(SizeF)), SizeF)
        myResizeHandlePenWidth = CType(info.GetValue("myResizeHandlePenWidth", GetType(Single)), Single)
        myBoundingHandlePenWidth = CType(info.GetValue("myBoundingHandlePenWidth", GetType(Single)), Single)
        myHidesSelection = CType(info.GetValue("myHidesSelection", GetType(Boolean)), Boolean)
        myDisableKeys = CType(info.GetValue("myDisableKeys", GetType(GoViewDisableKeys)), GoViewDisableKeys)
        myArrowMoveSmall = CType(info.GetValue("myArrowMoveSmall", GetType(Single)), Single)
        myArrowMoveLarge = CType(info.GetValue("myArrowMoveLarge", GetType(Single)), Single)

        myLayers = CType(info.GetValue("myLayers", GetType(GoLayerCollection)), GoLayerCollection)
        myBackgroundLayer = CType(info.GetValue("myBackgroundLayer", GetType(GoLayer)), GoLayer)

        myScrollSmallChange = CType(info.GetValue("myScrollSmallChange", GetType(Size)), Size)
        myAutoPanRegion = CType(info.GetValue("myAutoPanRegion", GetType(Size)), Size)
        myShowsNegativeCoordinates = CType(info.GetValue("myShowsNegativeCoordinates", GetType(Boolean)), Boolean)
        myOrigin = CType(info.GetValue("myOrigin", GetType(PointF)), PointF)
        myHorizScale = CType(info.GetValue("myHorizScale", GetType(Single)), Single)
        myVertScale = CType(info.GetValue("myVertScale", GetType(Single)), Single)
        myViewSize = CType(info.GetValue("myViewSize", GetType(Size)), Size)
        myDisplayRectangle = CType(info.GetValue("myDisplayRectangle", GetType(Rectangle)), Rectangle)
        ' The world scale is not read from the stream but taken from the document. This only works
        ' because myDocument was restored above, so these lines must stay after it.
        myHorizWorld = CType(myDocument.WorldScale.Width, Single)
        myVertWorld = CType(myDocument.WorldScale.Height, Single)
        mySmoothingMode = CType(info.GetValue("mySmoothingMode", GetType(SmoothingMode)), SmoothingMode)
        myTextRenderingHint = CType(info.GetValue("myTextRenderingHint", GetType(TextRenderingHint)), TextRenderingHint)
        myInterpolationMode = CType(info.GetValue("myInterpolationMode", GetType(InterpolationMode)), InterpolationMode)
        myCompositingQuality = CType(info.GetValue("myCompositingQuality", GetType(CompositingQuality)), CompositingQuality)
        myPixelOffsetMode = CType(info.GetValue("myPixelOffsetMode", GetType(PixelOffsetMode)), PixelOffsetMode)
        myAllowSelect = CType(info.GetValue("myAllowSelect", GetType(Boolean)), Boolean)
        myAllowMove = CType(info.GetValue("myAllowMove", GetType(Boolean)), Boolean)
        myAllowCopy = CType(info.GetValue("myAllowCopy", GetType(Boolean)), Boolean)
        myAllowResize = CType(info.GetValue("myAllowResize", GetType(Boolean)), Boolean)
        myAllowReshape = CType(info.GetValue("myAllowReshape", GetType(Boolean)), Boolean)
        myAllowDelete = CType(info.GetValue("myAllowDelete", GetType(Boolean)), Boolean)
        myAllowInsert = CType(info.GetValue("myAllowInsert", GetType(Boolean)), Boolean)
        myAllowLink = CType(info.GetValue("myAllowLink", GetType(Boolean)), Boolean)
        myAllowEdit = CType(info.GetValue("myAllowEdit", GetType(Boolean)), Boolean)
        myAllowMouse = CType(info.GetValue("myAllowMouse", GetType(Boolean)), Boolean)
        myAllowKey = CType(info.GetValue("myAllowKey", GetType(Boolean)), Boolean)
        myFirstInput = CType(info.GetValue("myFirstInput", GetType(GoInputEventArgs)), GoInputEventArgs)
        myLastInput = CType(info.GetValue("myLastInput", GetType(GoInputEventArgs)), GoInputEventArgs)

        myTool = CType(info.GetValue("myTool", GetType(IGoTool)), IGoTool)
        myDefaultTool = CType(info.GetValue("myDefaultTool", GetType(IGoTool)), IGoTool)
        myMouseDownTools = CType(info.GetValue("myMouseDownTools", GetType(ArrayList)), ArrayList)
        myMouseMoveTools = CType(info.GetValue("myMouseMoveTools", GetType(ArrayList)), ArrayList)
        myMouseUpTools = CType(info.GetValue("myMouseUpTools", GetType(ArrayList)), ArrayList)

        myDragsRealtime = CType(info.GetValue("myDragsRealtime", GetType(Boolean)), Boolean)
        myDragRoutesRealtime = CType(info.GetValue("myDragRoutesRealtime", GetType(Boolean)), Boolean)
        myPortGravity = CType(info.GetValue("myPortGravity", GetType(Single)), Single)
        myNewLinkPrototype = CType(info.GetValue("myNewLinkPrototype", GetType(GoObject)), GoObject)

        myBackgroundGrid = CType(info.GetValue("myBackgroundGrid", GetType(GoGrid)), GoGrid)
        mySheet = CType(info.GetValue("mySheet", GetType(GoSheet)), GoSheet)
        mySheetStyle = CType(info.GetValue("mySheetStyle", GetType(GoViewSheetStyle)), GoViewSheetStyle)
        mySheetRoom = CType(info.GetValue("mySheetRoom", GetType(Size)), Size)
        myShadowOffset = CType(info.GetValue("myShadowOffset", GetType(SizeF)), SizeF)
        myShadowColor = CType(info.GetValue("myShadowColor", GetType(Color)), Color)

        myPaintNothingScale = CType(info.GetValue("myPaintNothingScale", GetType(Single)), Single)
        myPaintGreekScale = CType(info.GetValue("myPaintGreekScale", GetType(Single)), Single)
        Me.EnableViewState = CType(info.GetValue("EnableViewState", GetType(Boolean)), Boolean)
        Me.ID = CType(info.GetValue("ID", GetType(String)), String)
        Me.AccessKey = CType(info.GetValue("AccessKey", GetType(String)), String)
        Me.BackColor = CType(info.GetValue("BackColor", GetType(Color)), Color)
        Me.BorderColor = CType(info.GetValue("BorderColor", GetType(Color)), Color)
        Me.BorderStyle = CType(info.GetValue("BorderStyle", GetType(System.Web.UI.WebControls.BorderStyle)), System.Web.UI.WebControls.BorderStyle)
        ' Units are stored as GoWebUnit and rebuilt with MakeUnit. The same applies to Height and
        ' Width.
        Me.BorderWidth = GoWebUnit.MakeUnit(CType(info.GetValue("BorderWidth", GetType(GoWebUnit)), GoWebUnit))
        Me.CssClass = CType(info.GetValue("CssClass", GetType(String)), String)
        Me.Enabled = CType(info.GetValue("Enabled", GetType(Boolean)), Boolean)
        Me.ForeColor = CType(info.GetValue("ForeColor", GetType(Color)), Color)
        Me.Height = GoWebUnit.MakeUnit(CType(info.GetValue("Height", GetType(GoWebUnit)), GoWebUnit))
        Me.TabIndex = CType(info.GetValue("TabIndex", GetType(Int16)), Int16)
        Me.ToolTip = CType(info.GetValue("ToolTip", GetType(String)), String)
        Me.Width = GoWebUnit.MakeUnit(CType(info.GetValue("Width", GetType(GoWebUnit)), GoWebUnit))
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Calls the <see cref="GoDocument.AbortTransaction"/> method on the current Document.
    ''' </summary>
    Public Overridable Function AbortTransaction() As Boolean
        Return Document.AbortTransaction()
    End Function

    ''' <summary>
    ''' Keeps a pool of point arrays indexed by their length. A pooled array is handed out at most
    ''' once, because its slot is cleared when taken. When no array of that length is pooled, a new
    ''' one is returned. For example, len 3 on an empty pool makes a 10-slot pool and returns a new
    ''' 3-element array.
    ''' </summary>
    Friend Function AllocTempPointArray(ByVal len As Integer) As PointF()
        If myTempArrays Is Nothing OrElse len >= myTempArrays.Length Then
            ' ReDim without Preserve discards every array pooled so far. The size is at least len
            ' + 1, so index len below is always in range.
            ReDim myTempArrays(Math.Max(len + 1, 10) - 1)
        End If
        Dim arr As PointF() = myTempArrays(len)
        If arr Is Nothing Then
            Return New PointF(len - 1) {}
        Else
            ' Clearing the slot keeps two callers from sharing one array.
            myTempArrays(len) = Nothing
            Return arr
        End If
    End Function

    ''' <summary>
    ''' Call this method before directly modifying objects in the Document.
    ''' </summary>
    Public Overridable Sub BeginUpdate()
        ' does nothing, unless subclasses override
    End Sub

    ''' <summary>
    ''' Return whether you are allowed to copy <see cref="GoObject"/>s.
    ''' </summary>
    ''' <remarks>
    ''' This includes being allowed to interact with objects in this view, as well as
    ''' what is permissible in the document.
    ''' </remarks>
    Public Overridable Function CanCopyObjects() As Boolean Implements IGoLayerAbilities.CanCopyObjects
        Return AllowCopy AndAlso Document.CanCopyObjects()
    End Function

    ''' <summary>
    ''' Return whether you are allowed to delete <see cref="GoObject"/>s.
    ''' </summary>
    ''' <remarks>
    ''' This includes being allowed to interact with objects in this view, as well as
    ''' what is permissible in the document.
    ''' </remarks>
    Public Overridable Function CanDeleteObjects() As Boolean Implements IGoLayerAbilities.CanDeleteObjects
        Return AllowDelete AndAlso Document.CanDeleteObjects()
    End Function

    Public Overridable Function CanEditCopy() As Boolean
        If (Not CanCopyObjects()) Then
            Return False
        End If
        If Selection.IsEmpty Then
            Return False
        End If
        ' Only the primary selection is checked, not every selected object.
        Return Selection.Primary.CanCopy()
    End Function

    Public Overridable Function CanEditCut() As Boolean
        If (Not CanCopyObjects()) Then
            Return False
        End If
        If (Not CanDeleteObjects()) Then
            Return False
        End If
        If Selection.IsEmpty Then
            Return False
        End If
        Dim obj As GoObject = Selection.Primary
        ' Cut needs both copy and delete rights on the primary object.
        Return obj.CanCopy() AndAlso obj.CanDelete()
    End Function

    Public Overridable Function CanEditDelete() As Boolean
        If (Not CanDeleteObjects()) Then
            Return False
        End If
        If Selection.IsEmpty Then
            Return False
        End If
        Return Selection.Primary.CanDelete()
    End Function

    Public Overridable Function CanEditEdit() As Boolean
        If (Not CanEditObjects()) Then
            Return False
        End If
        If Selection.IsEmpty Then
            Return False
        End If
        Return Selection.Primary.CanEdit()
    End Function

    ''' <summary>
    ''' Return whether you are allowed to edit <see cref="GoObject"/>s.
    ''' </summary>
    ''' <remarks>
    ''' This includes being allowed to interact with objects in this view, as well as
    ''' what is permissible in the document.
    ''' </remarks>
    Public Overridable Function CanEditObjects() As Boolean Implements IGoLayerAbilities.CanEditObjects
        Return AllowEdit AndAlso Document.CanEditObjects()
    End Function


    Public Overridable Function CanEditPaste() As Boolean
        If (Not CanInsertObjects()) Then
            Return False
        End If
        If (Document Is Nothing) Then
            Return False
        End If
        ' A paste is possible only if the session clipboard holds a GoDocument, which
        ' CopyToClipboard stores under this same key.
        Dim coll As GoDocument = TryCast(System.Web.HttpContext.Current.Session("MimeVex.GoWeb.Clipboard"), GoDocument)
        Return coll IsNot Nothing
    End Function

    ''' <summary>
    ''' Return whether you are allowed to insert <see cref="GoObject"/>s.
    ''' </summary>
    ''' <remarks>
    ''' This includes being allowed to interact with objects in this view, as well as
    ''' what is permissible in the document.
    ''' </remarks>
    Public Overridable Function CanInsertObjects() As Boolean Implements IGoLayerAbilities.CanInsertObjects
        Return AllowInsert AndAlso Document.CanInsertObjects()
    End Function

    ''' <summary>
    ''' Return whether you are allowed to link <see cref="GoObject"/>s.
    ''' </summary>
    ''' <remarks>
    ''' This includes being allowed to interact with objects in this view, as well as
    ''' what is permissible in the document.
    ''' </remarks>
    Public Overridable Function CanLinkObjects() As Boolean Implements IGoLayerAbilities.CanLinkObjects
        Return AllowLink AndAlso Document.CanLinkObjects()
    End Function

    ''' <summary>
    ''' Return whether you are allowed to move <see cref="GoObject"/>s.
    ''' </summary>
    ''' <remarks>
    ''' This includes being allowed to interact with objects in this view, as well as
    ''' what is permissible in the document.
    ''' </remarks>
    Public Overridable Function CanMoveObjects() As Boolean Implements IGoLayerAbilities.CanMoveObjects
        Return AllowMove AndAlso Document.CanMoveObjects()
    End Function

    Public Overridable Function CanRedo() As Boolean
        Return Document.CanRedo()
    End Function

    ''' <summary>
    ''' Return whether you are allowed to reshape <see cref="GoObject"/>s.
    ''' </summary>
    ''' <remarks>
    ''' This includes being allowed to interact with objects in this view, as well as
    ''' what is permissible in the document.
    ''' </remarks>
    Public Overridable Function CanReshapeObjects() As Boolean Implements IGoLayerAbilities.CanReshapeObjects
        Return AllowReshape AndAlso Document.CanReshapeObjects()
    End Function

    ''' <summary>
    ''' Return whether you are allowed to resize <see cref="GoObject"/>s.
    ''' </summary>
    ''' <remarks>
    ''' This includes being allowed to interact with objects in this view, as well as
    ''' what is permissible in the document.
    ''' </remarks>
    Public Overridable Function CanResizeObjects() As Boolean Implements IGoLayerAbilities.CanResizeObjects
        Return AllowResize AndAlso Document.CanResizeObjects()
    End Function

    Public Overridable Function CanScroll(ByVal down As Boolean, ByVal vertical As Boolean) As Boolean
        Dim pos As PointF = DocPosition
        Dim size As SizeF = DocExtentSize
        Dim orig As PointF = DocumentTopLeft
        Dim rect As SizeF = DocumentSize
        ' when scrolled to the end, Position + DocExtentSize equals document origin + size
        If vertical Then
            If down Then
                pos.Y += 1.0!
                ' The lower bound of the limit is the origin. When the document is shorter than
                ' the visible extent, the limit is the origin itself, so scrolling down reports
                ' False. For example, orig.Y = 0, height 500 and extent 200 give a limit of 300,
                ' so at 300 a step down clamps back to 300.
                pos.Y = Math.Min(pos.Y, Math.Max(orig.Y, orig.Y + rect.Height - size.Height))
            Else
                pos.Y -= 1.0!
                pos.Y = Math.Max(pos.Y, orig.Y)
            End If
        Else
            If down Then
                pos.X += 1.0!
                pos.X = Math.Min(pos.X, Math.Max(orig.X, orig.X + rect.Width - size.Width))
            Else
                pos.X -= 1.0!
                pos.X = Math.Max(pos.X, orig.X)
            End If
        End If
        ' Scrolling is possible only if a one-unit step, after clamping, actually changes the
        ' position.
        Return pos <> DocPosition
    End Function


    Public Overridable Function CanSelectObjects() As Boolean Implements IGoLayerAbilities.CanSelectObjects
        Return AllowSelect AndAlso Document.CanSelectObjects()
    End Function

    Public Overridable Function CanUndo() As Boolean
        Return Document.CanUndo()
    End Function

    Public Overridable Sub ClearSessionView()
        ' The entry key comes from MakeSessionViewID. Removing a key that is not present does
        ' nothing.
        Dim table As Hashtable = GetSessionViewsTable()
        Dim key As String = MakeSessionViewID()
        table.Remove(key)
    End Sub

    ''' <summary>
    ''' Computes the document position to scroll to while the mouse is dragged away from
    ''' the given origin point.
    ''' </summary>
    Public Overridable Function ComputeAutoPanDocPosition(ByVal originPnt As Point, ByVal viewPnt As Point) As PointF
        Dim docPos As PointF = DocPosition
        Dim viewPos As Point = ConvertDocToView(docPos)
        Dim panRegion As Size = AutoPanRegion
        Dim smallX As Integer
        Dim smallY As Integer
        Dim disp As Rectangle
        Dim dx As Integer, dy As Integer, rx As Integer, ry As Integer, rx2 As Integer, ry2 As Integer
        Dim nx1 As Integer, nx2 As Integer, ny1 As Integer, ny2 As Integer
        Dim smallChange As Size = ScrollSmallChange
        smallX = smallChange.Width
        smallY = ScrollSmallChange.Height
        disp = DisplayRectangle
        dx = viewPnt.X - originPnt.X
        dy = viewPnt.Y - originPnt.Y
        rx = panRegion.Width
        ry = panRegion.Height
        rx2 = 2 * rx
        ry2 = 2 * ry
        ' Pan speed grows with distance from the origin. Within rx there is no pan. Between rx and
        ' 2*rx the view moves one small step. Beyond 2*rx the step grows with the square of the
        ' overshoot, capped at the display width. For example, rx = 16, smallX = 16, dx = -52
        ' gives (-36)^2 \ 100 = 12 steps, which is 192 pixels.
        If dx < -rx2 Then
            ' Integer division by 100 truncates, so just past 2*rx the step count can be 1 or 2.
            ' For example, dx = -33 gives 289 \ 100 = 2.
            nx1 = (dx + rx) * (dx + rx) \ 100
            viewPos.X -= Math.Min(disp.Width, smallX * nx1)
        ElseIf dx < -rx Then
            viewPos.X -= smallX
        ElseIf dx > rx2 Then
            nx2 = (dx - rx) * (dx - rx) \ 100
            viewPos.X += Math.Min(disp.Width, smallX * nx2)
        ElseIf dx > rx Then
            viewPos.X += smallX
        End If
        If dy < -ry2 Then
            ny1 = (dy + ry) * (dy + ry) \ 100
            viewPos.Y -= Math.Min(disp.Height, smallY * ny1)
        ElseIf dy < -ry Then
            viewPos.Y -= smallY
        ElseIf dy > ry2 Then
            ny2 = (dy - ry) * (dy - ry) \ 100
            viewPos.Y += Math.Min(disp.Height, smallY * ny2)
        ElseIf dy > ry Then
            viewPos.Y += smallY
        End If
        ' The pan is computed in view pixels and then converted back, so the result is in document
        ' coordinates.
        Return ConvertViewToDoc(viewPos)
    End Function

    Public Overridable Function ComputeDocumentBounds() As RectangleF
        Return GoDocument.ComputeBounds(Document, Me)
    End Function

    ''' <summary>
    ''' Copies the objects of the given selection into the document, offset by the given size,
    ''' and selects the copies, optionally snapping them to the grid.
    ''' </summary>
    Public Overridable Sub CopySelection(ByVal sel As GoSelection, ByVal offset As SizeF, ByVal grid As Boolean)
        If sel Is Nothing Then
            sel = Selection
        End If
        ' if not the primary Selection of this view, you don't need CanCopyObjects()
        If sel Is Selection AndAlso Not CanCopyObjects() Then
            Return
        End If
        If sel.IsEmpty Then
            Return
        End If
        Dim doc As GoDocument = Document
        Dim tname As String = Nothing
        ' The previous SuspendsRouting value is saved so that nested callers get their own setting
        ' back.
        Dim oldSuspend As Boolean = doc.SuspendsRouting
        Try
            StartTransaction()
            doc.SuspendsRouting = True
            Dim coll As New GoCollection()
            coll.AddRange(sel)
            ' Sorting by z-order makes the copies keep the same relative stacking as the
            ' originals.
            Layers.SortByZOrder(coll)
            Dim env As GoCopyDictionary = doc.CreateCopyDictionary()
            doc.CopyFromCollection(coll, True, True, offset, env)
            ' The view's own Selection is replaced by the copies, even when sel is a different
            ' selection.
            Selection.Clear()
            RaiseSelectionStarting()
            Dim en As IDictionaryEnumerator = env.GetEnumerator()
            Do While en.MoveNext()
                Dim copied As GoObject = TryCast(en.Value, GoObject)
                ' The copy dictionary also holds copied child parts. Only top-level copies that
                ' landed in this document get selected.
                If copied IsNot Nothing AndAlso copied.IsTopLevel AndAlso copied.Document Is doc Then
                    Selection.Add(copied)
                End If
            Loop
            RaiseSelectionFinished()
            If grid Then
                Dim first As GoObject = Nothing
                For Each obj As GoObject In Selection
                    If Not TypeOf obj Is IGoLink Then
                        first = obj
                        Exit For
                    End If
                Next
                ' All links are shifted by the snap offset of the first non-link object, so links
                ' move with the nodes they join. If the selection holds only links, no link is
                ' moved.
                Dim snapOffset As SizeF = offset
                If first IsNot Nothing Then
                    Dim firstLoc As PointF = first.Location
                    Dim firstSnapped As PointF = SnapPoint(firstLoc, first)
                    ' For example, a first node at (13, 27) snapping to (10, 30) gives an offset
                    ' of (-3, 3).
                    snapOffset.Width = firstSnapped.X - firstLoc.X
                    snapOffset.Height = firstSnapped.Y - firstLoc.Y
                    For Each lnk As GoObject In Selection
                        If TypeOf lnk Is IGoLink Then
                            lnk.Position = New PointF(lnk.Left + snapOffset.Width, lnk.Top + snapOffset.Height)
                        End If
                    Next
                End If
                ' Each non-link object is then snapped on its own, so nodes can end up with
                ' different offsets.
                For Each obj As GoObject In Selection
                    If Not TypeOf obj Is IGoLink Then
                        Dim loc As PointF = obj.Location
                        Dim snapped As PointF = SnapPoint(loc, obj)
                        obj.DoMove(Me, loc, snapped)
                    End If
                Next
            End If
            doc.ResumeRouting(oldSuspend, Selection)
            ' tname is set only after every step succeeds. If an exception occurs earlier,
            ' FinishTransaction receives Nothing.
            tname = "Copy Selection"
        Finally
            ' Routing suspension is restored even when copying throws.
            doc.SuspendsRouting = oldSuspend
            FinishTransaction(tname)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the given objects into a new document kept in the session as the clipboard;
    ''' an empty collection clears the clipboard.
    ''' </summary>
    Public Overridable Sub CopyToClipboard(ByVal coll As IGoCollection)
        If coll Is Nothing OrElse coll.IsEmpty Then
            ' This needs HttpContext.Current with an active session. The key must match the one
            ' read in CanEditPaste.
            System.Web.HttpContext.Current.Session("MimeVex.GoWeb.Clipboard") = Nothing
            Return
        End If
        Dim doc As GoDocument = Document
        ' Without a document, the clipboard is left unchanged rather than cleared.
        If doc IsNot Nothing Then
            ' The clipboard uses the same document type as the view's document. That type needs a
            ' public parameterless constructor for Activator.CreateInstance.
            Dim clip As GoDocument = CType(Activator.CreateInstance(doc.GetType()), GoDocument)
            ' With no undo manager, copying into the clipboard records no undo history.
            clip.UndoManager = Nothing
            ' The layers are merged first so the copied objects have matching layers to go into.
            clip.MergeLayersFrom(doc)
            Dim copy As New GoCollection()
            copy.AddRange(coll)
            doc.Layers.SortByZOrder(copy)
            ' The copy uses a zero offset, so clipboard objects keep their original positions.
            clip.CopyFromCollection(copy, True, True, New SizeF(), Nothing)
            System.Web.HttpContext.Current.Session("MimeVex.GoWeb.Clipboard") = clip
        End If
    End Sub
#End Region


#Region " Conversions "

    Public Overridable Function ConvertDocToView(ByVal p As PointF) As Point
        Dim pos As PointF = DocPosition
        ' Doc to view: subtract DocPosition, multiply by scale and world scale, floor, then add
        ' the display offset. For example, pos.X = 100, scale 2, world 1, display X 1 and doc X
        ' 110.3 give floor(20.6) + 1 = 21.
        Return New Point(CInt(Math.Floor((p.X - pos.X) * myHorizScale * myHorizWorld)) + myDisplayRectangle.X,
                         CInt(Math.Floor((p.Y - pos.Y) * myVertScale * myVertWorld)) + myDisplayRectangle.Y)
    End Function

    Public Overridable Function ConvertDocToView(ByVal r As RectangleF) As Rectangle
        Dim pos As PointF = DocPosition
        Return New Rectangle(CInt(Math.Floor((r.X - pos.X) * myHorizScale * myHorizWorld)) + myDisplayRectangle.X,
                             CInt(Math.Floor((r.Y - pos.Y) * myVertScale * myVertWorld)) + myDisplayRectangle.Y,
                             CInt(Math.Ceiling(r.Width * myHorizScale * myHorizWorld)),
                             CInt(Math.Ceiling(r.Height * myVertScale * myVertWorld)))
    End Function

    Public Overridable Function ConvertDocToView(ByVal s As SizeF) As Size
        Return New Size(CInt(Math.Ceiling(s.Width * myHorizScale * myHorizWorld)),
                        CInt(Math.Ceiling(s.Height * myVertScale * myVertWorld)))
    End Function

    Public Overridable Function ConvertViewToDoc(ByVal p As Point) As PointF
        Dim pos As PointF = DocPosition
        ' This is the inverse of ConvertDocToView, without rounding. Scale and world factors must
        ' be nonzero.
        Return New PointF((p.X - myDisplayRectangle.X) / myHorizWorld / myHorizScale + pos.X,
                          (p.Y - myDisplayRectangle.Y) / myVertWorld / myVertScale + pos.Y)
    End Function

    Public Overridable Function ConvertViewToDoc(ByVal r As Rectangle) As RectangleF
        Dim pos As PointF = DocPosition
        Return New RectangleF((r.X - myDisplayRectangle.X) / myHorizWorld / myHorizScale + pos.X,
                              (r.Y - myDisplayRectangle.Y) / myVertWorld / myVertScale + pos.Y,
                              r.Width / myHorizWorld / myHorizScale,
                              r.Height / myVertWorld / myVertScale)
    End Function

    Public Overridable Function ConvertViewToDoc(ByVal s As Size) As SizeF
        Return New SizeF(s.Width / myHorizWorld / myHorizScale, s.Height / myVertWorld / myVertScale)
    End Function

    ''' <summary>
    ''' Handles a context click: the object at the point and its parents get a chance to handle it;
    ''' when there is no object, the background context click is raised.
    ''' </summary>
    Public Overridable Function DoContextClick(ByVal evt As GoInputEventArgs) As Boolean
        ' The event is raised before the object and its parents get a chance to handle it.
        ' Handling then stops at the first object that returns True.
        Dim obj As GoObject = PickObject(True, False, evt.DocPoint, False)
        If obj IsNot Nothing Then
            RaiseObjectContextClicked(obj, evt)
            Do While obj IsNot Nothing
                If obj.OnContextClick(evt, Me) Then
                    Return True
                End If
                obj = obj.Parent
            Loop
        Else
            RaiseBackgroundContextClicked(evt)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Handles a double click: the object at the point and its parents get a chance to handle it;
    ''' when there is no object, the background double click is raised.
    ''' </summary>
    Public Overridable Function DoDoubleClick(ByVal evt As GoInputEventArgs) As Boolean
        ' The event is raised before the object and its parents get a chance to handle it.
        ' Handling then stops at the first object that returns True.
        Dim obj As GoObject = PickObject(True, False, evt.DocPoint, False)
        If obj IsNot Nothing Then
            RaiseObjectDoubleClicked(obj, evt)
            Do While obj IsNot Nothing
                If obj.OnDoubleClick(evt, Me) Then
                    Return True
                End If
                obj = obj.Parent
            Loop
        Else
            RaiseBackgroundDoubleClicked(evt)
        End If
        Return False
    End Function

#End Region
#Region " Create View "

    Public Overridable Function CreateDataRenderer() As GoViewDataRenderer
        Return New GoViewDataRenderer(Me)
    End Function

    Public Overridable Function CreateDefaultTool() As IGoTool
        Return New GoToolManager(Me)
    End Function

    Public Overridable Function CreateDocument() As GoDocument
        Return New GoDocument()
    End Function

    ''' <summary>
    ''' Creates the grid shown on the background of the view.
    ''' </summary>
    Public Overridable Function CreateGrid() As GoGrid
        Dim grid As New GoGrid()
        ' OriginRelative is False, so the grid is placed in absolute document coordinates.
        grid.OriginRelative = False
        grid.UnboundedSpots = 10
        Return grid
    End Function

    ''' <summary>
    ''' This method makes a link from a particular port and to
    ''' a particular port using a new copy of the view's <c>NewLinkPrototype</c>.
    ''' </summary>
    ''' <remarks>
    ''' This initializes the new copy's <c>FromPort</c> and <c>ToPort</c> to
    ''' the given values, reparents the link to a common subgraph, and (if it's <c>IGoRoutable</c>)
    ''' calls <c>UpdateRoute()</c>.
    ''' </remarks>
    Public Overridable Function CreateLink(ByVal fromPort As IGoPort, ByVal toPort As IGoPort) As IGoLink
        If fromPort Is Nothing OrElse toPort Is Nothing OrElse fromPort.GoObject Is Nothing OrElse toPort.GoObject Is Nothing Then
            Return Nothing
        End If
        ' The new link is a complete copy of the prototype, so the prototype itself is never added
        ' to the document.
        If NewLinkPrototype Is Nothing Then
            Return Nothing
        End If
        ' If the prototype copy is not a link, Nothing is returned.
        Dim lnk As IGoLink = TryCast(Document.CreateCopyDictionary().CopyComplete(NewLinkPrototype), IGoLink)
        ' link prototype object is not a link
        If lnk Is Nothing OrElse lnk.GoObject Is Nothing Then
            Return Nothing
        End If

        lnk.FromPort = fromPort
        lnk.ToPort = toPort
        ' The link is reparented after both ports are set, because the common subgraph depends on
        ' them. Links layer is passed in as the default layer.
        GoSubGraphBase.ReparentToCommonSubGraph(lnk.GoObject, fromPort.GoObject, toPort.GoObject, True, Document.LinksLayer)

        Dim rtbl As IGoRoutable = TryCast(lnk, IGoRoutable)
        If rtbl IsNot Nothing Then
            ' The route is updated last, once the ports and parent are final.
            rtbl.UpdateRoute()
        End If
        Return lnk
    End Function

    ''' <summary>
    ''' Creates the selection for this view.
    ''' </summary>
    Public Overridable Function CreateSelection() As GoSelection
        Return New GoSelection(Me)
    End Function

    Public Overridable Function CreateSheet() As GoSheet
        Dim newSheet As New GoSheet()
        ' The sheet is hidden when SheetStyle is None.
        newSheet.Visible = (SheetStyle <> GoViewSheetStyle.None)
        newSheet.Printable = False
        ' The sheet starts at 850 by 1100 document units from the origin, and it is not printable.
        newSheet.Bounds = New RectangleF(0, 0, 850, 1100)
        Dim r As GoRectangle = newSheet.Paper
        Dim c As Color = Document.PaperColor
        ' A document with no paper color gets white paper.
        If c = Color.Empty Then
            c = Color.White
        End If
        r.Brush = New SolidBrush(c)
        Return newSheet
    End Function

    ''' <summary>
    ''' This method is called by a <see cref="GoView"/> to instantiate it from scratch.
    ''' </summary>
    Protected Overridable Sub CreateView()
        ' CreateView runs only once, and not at all for a view rebuilt by deserialization, because
        ' myLayers is already set then.
        If myLayers Is Nothing Then
            myLayers = New GoLayerCollection()
            myLayers.init(Me)
            ' The background layer is created before the document layers, with no layer given to
            ' insert before. Identifier -1 marks it apart from the document's layers.
            myBackgroundLayer = myLayers.CreateNewLayerBefore(Nothing)
            myBackgroundLayer.Identifier = -1

            If (myDocument Is Nothing) Then
                myDocument = CreateDocument()
            End If
            ' The change handler is attached before the layers are initialized from the document.
            AddHandler myDocument.Changed, myDocChangedEventHandler
            InitializeLayersFromDocument()

            ' add background grid after background layer initialized
            myBackgroundGrid = CreateGrid()
            BackgroundLayer.Add(myBackgroundGrid)

            mySelection = CreateSelection()
            myDefaultTool = CreateDefaultTool()
            myTool = DefaultTool
            ' The default tool is the current tool from the start.
            myTool.Start()

            EnableViewState = True
            myDataRenderer = CreateDataRenderer()
            Me.BackColor = Color.White

        End If
    End Sub


#End Region



    ''' <summary>
    ''' Removes each object in this selection from the document.
    ''' </summary>
    ''' <remarks>
    ''' The selection is copied to an array first, and the deletion walk goes from the end
    ''' (highest index) toward the start (index zero), so that the deletions do not
    ''' affect the iteration.
    ''' </remarks>
    Public Overridable Sub DeleteSelection(ByVal sel As GoSelection)
        If sel Is Nothing Then
            sel = Selection
        End If
        ' if not the primary Selection of this view, you don't need CanDeleteObjects()
        If sel Is Selection AndAlso Not CanDeleteObjects() Then
            Return
        End If
        If sel.IsEmpty Then
            Return
        End If
        Dim tname As String = Nothing
        Try
            StartTransaction()
            Dim e As New CancelEventArgs()
            RaiseSelectionDeleting(e)
            ' A cancelled delete still runs the Finally block, so FinishTransaction gets Nothing.
            If e.Cancel Then
                Return
            End If
            RaiseSelectionStarting()

            ' The selection is copied to an array because Remove changes sel while the loop runs.
            Dim arr() As GoObject = sel.CopyArray()
            Dim ndx As Integer
            Dim n As Integer = arr.Length
            For ndx = n - 1 To 0 Step -1
                Dim obj As GoObject = arr(ndx)
                ' Objects that refuse deletion stay in the selection.
                If obj IsNot Nothing AndAlso obj.CanDelete() Then
                    obj.Remove()
                    sel.Remove(obj)
                End If
            Next
            RaiseSelectionFinished()
            tname = "Delete Selection"
            RaiseSelectionDeleted()
        Finally
            ' deleting many objects is one transaction
            FinishTransaction(tname)
        End Try
    End Sub

    ''' <summary>
    ''' This releases the resources held by this <c>GoView</c>.
    ''' </summary>
    ''' <remarks>
    ''' If you have any subclass-specific resources that must be disposed,
    ''' override <c>Dispose</c> in your subclass.
    ''' </remarks>
    Public Overrides Sub Dispose()
        ' The base control is disposed before the document is cleared and the drawing resources
        ' are released.
        MyBase.Dispose()
        ' A new delegate for the same method and target compares equal, so this removes the
        ' handler added in CreateView.
        RemoveHandler myDocument.Changed, New GoChangedEventHandler(AddressOf SafeOnDocumentChanged)
        myDocument.Clear()
        If (myBuffer IsNot Nothing) Then
            myBuffer.Dispose()
            myBuffer = Nothing
        End If
        If (myBackgroundBrush IsNot Nothing) Then
            myBackgroundBrush.Dispose()
            myBackgroundBrush = Nothing
        End If
        If (myShadowBrush IsNot Nothing) Then
            myShadowBrush.Dispose()
            myShadowBrush = Nothing
        End If
        If (myShadowPen IsNot Nothing) Then
            myShadowPen.Dispose()
            myShadowPen = Nothing
        End If
    End Sub


#Region " Scrolling "

    Friend Sub DoAutoPan(ByVal originPnt As Point, ByVal viewPnt As Point)
    End Sub
    Friend Sub DoAutoScroll(ByVal viewPnt As Point)
    End Sub
#End Region






    ''' <summary>
    ''' A cancellation of mouse input is transferred to the GoView's Tool.
    ''' </summary>
    Public Overridable Sub DoCancelMouse()
        Tool.DoCancelMouse()
    End Sub

    ''' <summary>
    ''' A key press that the GoView receives is transferred to
    ''' the GoView's Tool.
    ''' </summary>
    Public Overridable Sub DoKeyDown()
        Tool.DoKeyDown()
    End Sub

    ''' <summary>
    ''' An event that the GoView receives from mouse input is transferred to
    ''' the GoView's Tool
    ''' </summary>
    Public Overridable Sub DoMouseDown()
        Tool.DoMouseDown()
    End Sub

    ''' <summary>
    ''' An event that the GoView receives from mouse input is transferred to
    ''' the GoView's Tool
    ''' </summary>
    Public Overridable Sub DoMouseMove()
        Tool.DoMouseMove()
    End Sub

    ''' <summary>
    ''' An event that the GoView receives from mouse input is transferred to
    ''' the GoView's Tool
    ''' </summary>
    Public Overridable Sub DoMouseUp()
        Tool.DoMouseUp()
    End Sub
    ''' <summary>
    ''' An event that the GoView receives from mouse input is transferred to
    ''' the GoView's Tool
    ''' </summary>
    Public Overridable Sub DoMouseWheel()
        Tool.DoMouseWheel()
    End Sub


    ''' <summary>
    ''' When a <see cref="GoObject"/> is no longer the top-level object
    ''' containing the point when the mouse moves,
    ''' its <c>OnEnterLeave</c> method is called.
    ''' </summary>
    ''' <remarks>
    ''' The objects that are left, the objects that are entered and then their common
    ''' parents get <c>OnEnterLeave</c> called, until one of them handles it.
    ''' </remarks>
    Public Overridable Sub DoObjectEnterLeave(ByVal from As GoObject, ByVal [to] As GoObject, ByVal evt As GoInputEventArgs)
        ' The event is raised before any object gets a chance to handle the change.
        RaiseObjectEnterLeave(from, [to], evt)

        ' Leave handling bubbles from the old object up to the common parent. It does not stop the
        ' enter chain.
        Dim common As GoObject = GoObject.FindCommonParent(from, [to])
        Dim obj As GoObject = from
        While obj IsNot Nothing AndAlso obj IsNot common
            If obj.OnEnterLeave(from, [to], Me) Then
                Exit While
            End If
            obj = obj.Parent
        End While
        ' The common parents are tried only if no object on the entered side handled the change.
        Dim done As Boolean = False
        obj = [to]
        While obj IsNot Nothing AndAlso obj IsNot common
            If obj.OnEnterLeave(from, [to], Me) Then
                done = True
                Exit While
            End If
            obj = obj.Parent
        End While
        If done Then
            Return
        End If
        While common IsNot Nothing
            If common.OnEnterLeave(from, [to], Me) Then
                Return
            End If
            common = common.Parent
        End While
    End Sub

#Region " Fields "

    Private myBorderSize As New Size(10, 10),
        myScrollMarginBackgroundColor As Color = Color.LightGray,
        myScrollMarginForegroundColor As Color = Color.Black,
        myBuffer As Bitmap,
        myShowsVerticalScrollButtons As Boolean = True, myShowsHorizontalScrollButtons As Boolean = True,
        myScrollMarginToolTip As String = "Click to Scroll {0}; Shift-Click to Scroll by a Page"

    Private myScriptFile As String = "", myCssFile As String = ""
    Private myImagePage As String = "GoWebImage.aspx",
        myImageFormat As ImageFormat = ImageFormat.Png,
        myNoPost As Boolean,
        mySessionViewID As String = "",
        myRenderCount As Integer,
        myBackgroundBrush As System.Drawing.Brush,
        mySafeID As String


    Private myMaximumSelectionCount As Integer = 999999,
        mySelectInRectangleStyle As GoPickInRectangleStyle = GoPickInRectangleStyle.SelectableOnlyContained,
        myPrimarySelectionColor As Color = Color.Chartreuse, mySecondarySelectionColor As Color = Color.Cyan, myNoFocusSelectionColor As Color = Color.LightGray,
        myResizeHandleSize As New SizeF(6, 6), myResizeHandlePenWidth As Single = 1.0!, myBoundingHandlePenWidth As Single = 2.0!,
        myHidesSelection As Boolean,
        myDisableKeys As GoViewDisableKeys = GoViewDisableKeys.ArrowMove,
        myArrowMoveSmall As Single = 1.0!, myArrowMoveLarge As Single = 10.0!

    Private myScrollSmallChange As Size = New Size(16, 16), myAutoPanRegion As Size = New Size(16, 16),
        myShowsNegativeCoordinates As Boolean = True
    ' notes:
    ' the ViewOrigin appears at view point (DisplayRectangle.X, DisplayRectangle.Y)
    ' and document point (Position.X, Position.Y)
    Friend myOrigin As PointF,
       myHorizScale As Single = 1.0!, myVertScale As Single = 1.0!,
       myViewSize As System.Drawing.Size = New Size(-1, -1),
       myDisplayRectangle As New Rectangle(1, 1, -999999, -999999),
       myHorizWorld As Single = 1.0!, myVertWorld As Single = 1.0!

    Private mySmoothingMode As SmoothingMode = SmoothingMode.HighQuality,
       myTextRenderingHint As TextRenderingHint = TextRenderingHint.ClearTypeGridFit,
       myInterpolationMode As InterpolationMode = InterpolationMode.HighQualityBicubic,
       myCompositingQuality As CompositingQuality = CompositingQuality.AssumeLinear,
       myPixelOffsetMode As PixelOffsetMode = PixelOffsetMode.HighQuality,
       myAllowSelect As Boolean = True,
       myAllowMove As Boolean = True,
       myAllowCopy As Boolean = True,
       myAllowResize As Boolean = True,
       myAllowReshape As Boolean = True,
       myAllowDelete As Boolean = True,
       myAllowInsert As Boolean = True,
       myAllowLink As Boolean = True,
       myAllowEdit As Boolean = True,
       myAllowMouse As Boolean = True,
       myAllowKey As Boolean = True

    ' input events
    Private myUpdateHandles As New ArrayList(),
       myFirstInput As New GoInputEventArgs(), myLastInput As New GoInputEventArgs()

    'mouse tools
    Private myTool As IGoTool,
       myDefaultTool As IGoTool,
       myMouseDownTools As ArrayList,
       myMouseMoveTools As ArrayList,
       myMouseUpTools As ArrayList

    ' Drag Tool properties
    Private myDragsRealtime As Boolean,
            myDragRoutesRealtime As Boolean = True
    ' Link Tool properties
    Private myPortGravity As Single = 100.0!, myNewLinkPrototype As GoObject = New GoLink()

    Private mySheet As GoSheet,
        mySheetStyle As GoViewSheetStyle,
        mySheetRoom As New Size(10, 10),
        myBackgroundGrid As GoGrid,
        myShadowBrush As SolidBrush,
        myShadowPen As Pen,
        myShadowOffset As New SizeF(5.0!, 5.0!),
        myShadowColor As Color = Color.FromArgb(127, Color.Gray),
        myPaintNothingScale As Single = 0.13F,
        myPaintGreekScale As Single = 0.24F

    ''' <summary>
    ''' This delegate is added to the document's Changed event in CreateView.
    ''' </summary>
    Private myDocChangedEventHandler As New GoChangedEventHandler(AddressOf SafeOnDocumentChanged)

#End Region

End Class


End Namespace

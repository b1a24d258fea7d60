Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Web.SessionState

Namespace GoWeb
    Partial Public Class GoView
        Inherits WebControl
        Implements IPostBackEventHandler, ISerializable, IGoLayerCollectionContainer, IGoLayerAbilities

#Region "Event methods"

        ''' <summary>
        ''' Raise events when the user ends a selection drag in this view.
        ''' </summary>
        ''' <remarks>
        ''' DoSelectionDropped calls
        ''' <see cref="GoObject.OnSelectionDropped">GoObject.OnSelectionDropped</see>
        ''' on the topmost
        ''' <see cref="GoObject">GoObject</see>
        ''' that is under the dropped position, and then on its parents.
        ''' If the
        ''' <see cref="GoObjectEventArgs.GoObject">GoObject</see>
        ''' property becomes null, this returns false without calling the parents.
        ''' </remarks>
        Public Overridable Function DoSelectionDropped(ByVal evt As GoInputEventArgs) As Boolean
            Dim obj As GoObject = PickObjectExcluding(True, False, evt.DocPoint, False, Selection)
            If obj IsNot Nothing Then
                Dim args As New GoObjectEventArgs(obj, evt)
                OnObjectSelectionDropped(args)
                Do While obj IsNot Nothing
                    If obj.OnSelectionDropped(args, Me) Then
                        Return True
                    End If
                    If args.GoObject Is Nothing Then
                        Return False
                    End If
                    obj = obj.Parent
                Loop
            Else
                RaiseBackgroundSelectionDropped(evt)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Raise events when the user ends an illegal selection drag in this view.
        ''' </summary>
        ''' <remarks>
        ''' DoSelectionDropReject calls
        ''' <see cref="GoObject.OnSelectionDropReject">GoObject.OnSelectionDropReject</see>
        ''' on the topmost
        ''' <see cref="GoObject">GoObject</see>
        ''' at the dropped position, and then on its parents.
        ''' If after raising the
        ''' <see cref="GoView.ObjectSelectionDropReject">ObjectSelectionDropReject</see>
        ''' event the
        ''' <see cref="GoObjectEventArgs.InputState">GoObjectEventArgs.InputState</see>
        ''' indicates failure, this method returns true.
        ''' If a
        ''' <see cref="GoObject">GoObject</see>
        ''' consumes the error, this also returns true.
        ''' </remarks>
        Public Overridable Function DoSelectionDropReject(ByVal evt As GoInputEventArgs) As Boolean
            Dim obj As GoObject = PickObjectExcluding(True, False, evt.DocPoint, False, Selection)
            If obj Is Nothing Then
                Dim args As GoInputEventArgs = New GoInputEventArgs(evt)
                RaiseBackgroundSelectionDropReject(args)
                If args.InputState = GoInputState.Failed Then
                    Return True
                End If
            Else
                Dim args As New GoObjectEventArgs(obj, evt)
                RaiseObjectSelectionDropReject(args)
                If args.InputState <> GoInputState.Failed Then
                    Do While obj IsNot Nothing
                        If obj.OnSelectionDropReject(args, Me) OrElse args.InputState = GoInputState.Failed Then
                            Return True
                        End If
                        If args.GoObject Is Nothing Then
                            Return False
                        End If
                        obj = obj.Parent
                    Loop
                Else
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Raise events when the user clicks in this view.
        ''' </summary>
        ''' <remarks>
        ''' DoSingleClick calls
        ''' <see cref="GoObject.OnSingleClick">GoObject.OnSingleClick</see>
        ''' on the topmost
        ''' <see cref="GoObject">GoObject</see>
        ''' at the mouse position, and then on its parents until one returns true.
        ''' If no object was picked, DoSingleClick calls
        ''' <see cref="GoView.RaiseBackgroundSingleClicked">RaiseBackgroundSingleClicked</see>.
        ''' </remarks>
        Public Overridable Function DoSingleClick(ByVal evt As GoInputEventArgs) As Boolean
            Dim obj As GoObject = PickObject(True, False, evt.DocPoint, False)
            If obj IsNot Nothing Then
                RaiseObjectSingleClicked(obj, evt)
                Do While obj IsNot Nothing
                    If obj.OnSingleClick(evt, Me) Then
                        Return True
                    End If
                    obj = obj.Parent
                Loop
            Else
                RaiseBackgroundSingleClicked(evt)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Raise events when the mouse wheel is turned in the view.
        ''' </summary>
        ''' <remarks>
        ''' With the Control key this zooms around the mouse point;
        ''' with the Shift key this scrolls horizontally; otherwise this scrolls vertically.
        ''' </remarks>
        Public Overridable Sub DoWheel(ByVal evt As GoInputEventArgs)
            If evt.Delta <> 0 Then
                If evt.Control Then
                    ' zoom
                    Dim docpos As PointF = Me.DocPosition
                    Me.DocScale = Me.DocScale * (1 + evt.Delta / (120.0F * 20.0F))
                    Dim newviewp As PointF = Me.ConvertViewToDoc(evt.ViewPoint)
                    Me.DocPosition = New PointF(docpos.X + evt.DocPoint.X - newviewp.X, docpos.Y + evt.DocPoint.Y - newviewp.Y)
                Else
                    Dim num As Integer = -evt.Delta \ 120
                    If evt.Shift Then
                        Me.ScrollLine(num, 0)
                    Else
                        Me.ScrollLine(0, num)
                    End If
                End If
            End If
        End Sub

#End Region 'Event methods

#Region "Edit commands"

        ''' <summary>
        ''' Copy the current selection to the Clipboard.
        ''' </summary>
        Public Overridable Sub EditCopy()
            If Not CanCopyObjects() Then
                Return
            End If

            Dim tname As String = Nothing
            Try
                StartTransaction()

                CopyToClipboard(Selection)
                tname = "Copy"

                RaiseClipboardCopied()
            Catch ex As Exception
                GoObject.Trace("EditCopy: " & ex.ToString())
                Throw
            Finally
                Dim um As GoUndoManager = Document.UndoManager
                If um IsNot Nothing AndAlso um.CurrentEdit Is Nothing Then
                    um.CurrentEdit = New GoUndoManagerCompoundEdit()
                End If
                FinishTransaction(tname)
            End Try
        End Sub

        ''' <summary>
        ''' Copy the current selection to the Clipboard and delete the selection.
        ''' </summary>
        Public Overridable Sub EditCut()
            If Not CanCopyObjects() OrElse Not CanDeleteObjects() Then
                Return
            End If

            Dim tname As String = Nothing
            Try
                StartTransaction()

                CopyToClipboard(Selection)
                DeleteSelection(Selection)
                tname = "Cut"

                RaiseClipboardCopied()
            Catch ex As Exception
                GoObject.Trace("EditCut: " & ex.ToString())
                Throw
            Finally
                FinishTransaction(tname)
            End Try
        End Sub

        ''' <summary>
        ''' Delete the current selection.
        ''' </summary>
        Public Overridable Sub EditDelete()
            DeleteSelection(Selection)
        End Sub

        ''' <summary>
        ''' Edit the current object.
        ''' </summary>
        Public Overridable Sub EditEdit()
            EditObject(Selection.Primary)
        End Sub

        ' Causes the current object to be edited.
        Public Overridable Sub EditObject(ByVal obj As GoObject)
            If obj IsNot Nothing AndAlso CanEditObjects() AndAlso obj.CanEdit() Then
                obj.DoBeginEdit(Me)
            End If
        End Sub

        ''' <summary>
        ''' Paste the Clipboard into the view.
        ''' </summary>
        Public Overridable Sub EditPaste()
            If Not CanInsertObjects() Then
                Return
            End If

            Dim doc As GoDocument = Document
            Dim tname As String = Nothing
            Dim routing As Boolean = doc.SuspendsRouting
            Try
                StartTransaction()
                doc.SuspendsRouting = True


                Dim dict As GoCopyDictionary = PasteFromClipboard()
                If dict IsNot Nothing Then
                    Dim first As Boolean = False
                    RaiseSelectionStarting()
                    Dim it As IDictionaryEnumerator = dict.GetEnumerator()
                    Do While it.MoveNext()
                        Dim key As GoObject = TryCast(it.Key, GoObject)
                        If key IsNot Nothing AndAlso key.IsTopLevel Then
                            Dim copyobj As GoObject = TryCast(it.Value, GoObject)
                            If copyobj IsNot Nothing AndAlso copyobj.IsTopLevel AndAlso copyobj.Document Is doc Then
                                If Not first Then
                                    first = True
                                    Selection.Clear()
                                End If
                                Selection.Add(copyobj)
                            End If
                        End If
                    Loop
                    RaiseSelectionFinished()
                End If
                tname = "Paste"

                RaiseClipboardPasted()


                doc.ResumeRouting(routing, Selection)
            Catch ex As Exception
                GoObject.Trace("EditPaste: " & ex.ToString())
                Throw
            Finally
                doc.SuspendsRouting = routing
                FinishTransaction(tname)
            End Try
        End Sub

#End Region 'Edit commands

#Region "Externally useful functions"

        ''' <summary>
        ''' Ends a period of changes to the view.
        ''' This implementation does nothing.
        ''' </summary>
        Public Overridable Sub EndUpdate()
        End Sub

        ''' <summary>
        ''' Find a <see cref="GoView"/> whose session view name equals a given string.
        ''' </summary>
        Friend Function FindGoView(ByVal safename As String) As GoView
            Return FindGoView1(Me.Page, safename)
        End Function

        Private Function FindGoView1(ByVal cntrl As System.Web.UI.Control, ByVal safename As String) As GoView
            Dim view As GoView = TryCast(cntrl, GoView)
            If view IsNot Nothing AndAlso view.MakeSessionViewID() = safename Then
                Return view
            End If

            For Each item As System.Web.UI.Control In cntrl.Controls
                Dim result As GoView = FindGoView1(item, safename)
                If result IsNot Nothing Then
                    Return result
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Find a mouse tool of the specified type.
        ''' </summary>
        Public Function FindMouseTool(ByVal tooltype As Type) As IGoTool
            Return FindMouseTool(tooltype, False)
        End Function

        ''' <summary>
        ''' Find a mouse tool of the specified type.
        ''' </summary>
        ''' <remarks>
        ''' If <c>subclass</c> is true, FindMouseTool will find derived types.
        ''' </remarks>
        Public Overridable Function FindMouseTool(ByVal tooltype As Type, ByVal subclass As Boolean) As IGoTool
            Dim i As Integer
            Dim list As IList = MouseDownTools
            For i = 0 To list.Count - 1
                Dim tool As Object = list.Item(i)
                If tool.[GetType]() Is tooltype OrElse subclass AndAlso tool.[GetType]().IsSubclassOf(tooltype) Then
                    Return CType(tool, IGoTool)
                End If
            Next i
            list = MouseMoveTools
            For i = 0 To list.Count - 1
                Dim tool As Object = list.Item(i)
                If tool.[GetType]() Is tooltype OrElse subclass AndAlso tool.[GetType]().IsSubclassOf(tooltype) Then
                    Return CType(tool, IGoTool)
                End If
            Next i
            list = MouseUpTools
            For i = 0 To list.Count - 1
                Dim tool As Object = list.Item(i)
                If tool.[GetType]() Is tooltype OrElse subclass AndAlso tool.[GetType]().IsSubclassOf(tooltype) Then
                    Return CType(tool, IGoTool)
                End If
            Next i
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the point in document coordinates nearest to <c>p</c> on the
        ''' <see cref="GoView.Grid"/>
        ''' of this view, using <see cref="GoGrid.FindNearestGridPoint">GoGrid.FindNearestGridPoint</see>.
        ''' </summary>
        Public Function FindNearestGridPoint(ByVal p As PointF) As PointF
            If Me.Grid IsNot Nothing Then
                Return Me.Grid.FindNearestGridPoint(p, Nothing)
            End If
            Return p
        End Function

        ''' <summary>
        ''' Find an existing session-based
        ''' <see cref="GoView">GoView</see>
        ''' that has been previously added to the
        ''' <see cref="HttpSessionState">HttpSessionState</see>.
        ''' </summary>
        Public Overridable Function FindSessionView() As GoView
            Dim table As Hashtable = GetSessionViewsTable()
            Dim s As String = MakeSessionViewID()
            Dim view As GoView = TryCast(table(s), GoView)
            Return view
        End Function

        ''' <summary>
        ''' Attempts to finish the current transaction.
        ''' The
        ''' <see cref="GoView.Document">Document</see> decides whether
        ''' to call delayed handlers and Update, whether to
        ''' <see langword="Commit"/>
        ''' the current
        ''' <see cref="GoUndoManagerCompoundEdit">GoUndoManagerCompoundEdit</see>.
        ''' Call
        ''' <see cref="GoView.StartTransaction">StartTransaction</see>
        ''' before making changes to the document
        ''' in the context of the view.
        ''' </summary>
        Public Overridable Function FinishTransaction(ByVal tname As String) As Boolean
            Return Document.FinishTransaction(tname)
        End Function

        ''' <summary>
        ''' Returns the array of <see cref="PointF">PointF</see> structures
        ''' back to the list of temporary arrays.
        ''' </summary>
        Friend Sub FreeTempPointArray(ByVal points() As PointF)
            Dim size As Integer = points.Length
            If myTempArrays IsNot Nothing AndAlso size < myTempArrays.Length Then
                myTempArrays(size) = points
            End If
        End Sub

#End Region 'Externally useful functions

#Region "Internal methods and properties"

        Private Function GenerateNoPostInit() As String
            Dim s As String = "goInit('" & SafeID & "','" & UniqueID & "','" & MakeSessionViewID() & "'," & (If(NoPost, "true,", "false,")) & GoPartInfo.SQuote(ImagePage) & ",'"
            Dim ov As GoOverview = TryCast(Me, GoOverview)
            If ov IsNot Nothing AndAlso ov.Observed IsNot Nothing Then
                s &= ov.Observed.SafeID
            End If
            s &= "',(typeof " & DataRenderer.GenerateViewRef() & "=='undefined'?null:" & DataRenderer.GenerateViewRef() & ")," & (If(CanMoveObjects() OrElse CanCopyObjects(), "false,", "true,")) & myRenderCount.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
            Return s
        End Function

        ''' <summary>
        ''' Generates a session ID for viewing
        ''' </summary>
        Friend Sub GenerateUniqueSessionViewID()
            ' generates a guid string with characters from [0-9a-f],
            ' unique throughout the session
            If SessionViewID.Length = 0 Then
                SessionViewID = Guid.NewGuid().ToString("N")
            End If
        End Sub

        Public Overridable Function GetBitmap() As Bitmap
            Return GetBitmapByInfo(Nothing)
        End Function

        Friend Function GetBitmapByInfo(ByVal pinfo As GoWebPrintInfo) As Bitmap
            SyncLock GetType(GoView)
                Dim oldorigin As PointF = myOrigin
                Dim oldhorizscale As Single = myHorizScale
                Dim oldvertscale As Single = myVertScale
                Dim oldbordersize As Size = myBorderSize
                Dim oldRect As Rectangle = myDisplayRectangle
                Dim rect As Rectangle
                If pinfo IsNot Nothing Then
                    myOrigin = New PointF(pinfo.PositionX, pinfo.PositionY)
                    myHorizScale = pinfo.Scale
                    myVertScale = pinfo.Scale
                    myBorderSize = New Size(0, 0)
                    myViewSize = New Size(pinfo.ImageWidth, pinfo.ImageHeight)
                    myDisplayRectangle = New Rectangle(0, 0, pinfo.ImageWidth, pinfo.ImageHeight)
                    rect = myDisplayRectangle
                Else
                    rect = New Rectangle(0, 0, CInt(Fix(Width.Value)), CInt(Fix(Height.Value)))
                End If


                If myBuffer Is Nothing OrElse myBuffer.Width <> rect.Width OrElse myBuffer.Height <> rect.Height Then
                    If myBuffer IsNot Nothing Then myBuffer.Dispose()
                    myBuffer = New Bitmap(rect.Width, rect.Height)
                End If

                Dim g As Graphics = Nothing
                Try

                    g = Graphics.FromImage(myBuffer)
                    g.PageUnit = GraphicsUnit.Pixel

                    PaintBorder(g, rect)

                    Dim vrect As Rectangle = Me.DisplayRectangle
                    g.IntersectClip(vrect)

                    ' transform the Graphics to the document coordinate system
                    Dim damage As RectangleF = Me.ConvertViewToDoc(vrect)
                    g.TranslateTransform(CType(myDisplayRectangle.X, Single), CType(myDisplayRectangle.Y, Single))
                    g.ScaleTransform(myHorizScale * myHorizWorld, myVertScale * myVertWorld)
                    Dim docpos As PointF = Me.DocPosition
                    g.TranslateTransform(-docpos.X, -docpos.Y)

                    Me.UpdateDelayedSelectionHandles()

                    Me.PaintView(g, damage)
                Finally
                    myOrigin = oldorigin
                    myHorizScale = oldhorizscale
                    myVertScale = oldvertscale
                    myBorderSize = oldbordersize
                    myViewSize = New Size(-1, -1)
                    myDisplayRectangle = oldRect
                    g.Dispose()

                End Try
            End SyncLock

            Return myBuffer
        End Function

        Friend Function GetBitmapByRequest(ByVal table As System.Collections.Specialized.NameValueCollection) As Bitmap
            Dim scaleS As String = table.Item("scale")
            Dim xS As String = table.Item("x")
            Dim yS As String = table.Item("y")
            Dim widthS As String = table.Item("width")
            Dim heightS As String = table.Item("height")
            Dim pxS As String = table.Item("px")
            Dim pyS As String = table.Item("py")
            Dim numpxS As String = table.Item("numpx")
            Dim numpyS As String = table.Item("numpy")

            Dim scale As Single = SafeParseF(scaleS, 1.0F)
            Dim x As Single = SafeParseF(xS, Me.DocPosition.X)
            Dim y As Single = SafeParseF(yS, Me.DocPosition.Y)
            Dim imageWidth As Integer = SafeParse(widthS, CInt(Fix(Me.Width.Value)))
            Dim imageHeight As Integer = SafeParse(heightS, CInt(Fix(Me.Height.Value)))
            imageWidth = Math.Min(Math.Max(imageWidth, 1), Math.Max(2000, CInt(Fix(Me.Width.Value))))
            imageHeight = Math.Min(Math.Max(imageHeight, 1), Math.Max(2000, CInt(Fix(Me.Height.Value))))
            Dim px As Integer = SafeParse(pxS, 0)
            Dim py As Integer = SafeParse(pyS, 0)
            Dim numpx As Integer = SafeParse(numpxS, 1)
            Dim numpy As Integer = SafeParse(numpyS, 1)

            Dim pinfo As GoWebPrintInfo = New GoWebPrintInfo()
            pinfo.Scale = scale
            pinfo.PositionX = x
            pinfo.PositionY = y
            pinfo.ImageWidth = imageWidth
            pinfo.ImageHeight = imageHeight
            pinfo.PageX = px
            pinfo.PageY = py
            pinfo.PagesAcross = numpx
            pinfo.PagesDown = numpy

            ' the request may contain:
            '
            ' scale		[float]		scale of the image
            ' x			[float]		document scroll x coordinate, in doc units
            ' y			[float]		document scroll y coordinate, in doc units
            ' width		[Integer]	image width, in pixels
            ' height	[Integer]	image height, in pixels
            ' px, py	[Integer]	page position
            ' numpx, numpy [Integer]	pages across and down

            Return GetBitmapByInfo(pinfo)
        End Function

        Private Function GetPostBackEventParams(ByVal evtargs As String) As Hashtable
            Dim parts As String() = evtargs.Split(New Char() {"&"c})
            Dim table As New Hashtable()
            For idx As Integer = 0 To parts.Length - 1
                Dim part As String = parts(idx)
                Dim eq As Integer = part.IndexOf("="c)
                Dim key As String
                Dim value As String
                If eq < 0 Then
                    key = part
                    value = ""
                Else
                    key = part.Substring(0, eq)
                    value = part.Substring(eq + 1)
                End If
                table(key) = value
            Next
            Return table
        End Function

        ''' <summary>
        ''' Get the table of views stored in the current session, creating it if needed.
        ''' </summary>
        Public Overridable Function GetSessionViewsTable() As Hashtable
            Dim table As Hashtable = TryCast(HttpContext.Current.Session("MimeVex.GoWeb.GoViews"), Hashtable)
            If table Is Nothing Then
                table = New Hashtable()
                HttpContext.Current.Session("MimeVex.GoWeb.GoViews") = table
            End If
            Return table
        End Function

#End Region 'Internal methods and properties

#Region "Background image methods"

        ''' <summary>
        ''' Get the Bitmap that <see cref="GoView">GoView</see> will use to paint the collection.
        ''' </summary>
        ''' <remarks>
        ''' Only visible objects are painted.
        ''' </remarks>
        Public Function GetBitmapFromCollection(ByVal coll As IGoCollection) As Bitmap
            Dim bnds As RectangleF = GoDocument.ComputeBounds(coll, Me)
            Return GetBitmapFromCollection(coll, bnds, True)
        End Function

        ''' <summary>
        ''' Get the Bitmap that <see cref="GoView">GoView</see> will use to paint the collection.
        ''' </summary>
        ''' <remarks>
        ''' Only visible objects are painted.
        ''' </remarks>
        Public Function GetBitmapFromCollection(ByVal coll As IGoCollection, ByVal bounds As RectangleF, ByVal paper As Boolean) As Bitmap
            Dim scale As Single = 1.0F
            Dim threshold As Single = 2000 / WorldScale.Width
            Dim threshold2 As Single = 2000 / WorldScale.Height
            If bounds.Width > threshold OrElse bounds.Height > threshold2 Then
                scale = Math.Min(threshold / bounds.Width, threshold2 / bounds.Height)
            End If

            Return GetBitmapFromCollection(coll, bounds, scale, paper)
        End Function

        Public Overridable Function GetBitmapFromCollection(ByVal coll As IGoCollection, ByVal bounds As RectangleF, ByVal scale As Single, ByVal paper As Boolean) As Bitmap
            If scale < 9.0E-09F Then
                scale = 9.0E-09F
            End If

            Dim bmpWidth As Integer = CInt(Math.Ceiling(CDbl(bounds.Width * scale)))
            Dim bmpHeight As Integer = CInt(Math.Ceiling(CDbl(bounds.Height * scale)))
            If bmpWidth < 1 Then
                bmpWidth = 1
            End If
            If bmpHeight < 1 Then
                bmpHeight = 1
            End If

            SyncLock GetType(GoView)
                Dim bmp As Bitmap = New Bitmap(bmpWidth, bmpHeight)
                Dim g As Graphics = Graphics.FromImage(bmp)
                g.PageUnit = GraphicsUnit.Pixel
                g.SmoothingMode = Me.SmoothingMode
                g.TextRenderingHint = Me.TextRenderingHint
                g.InterpolationMode = Me.InterpolationMode
                g.CompositingQuality = Me.CompositingQuality
                g.PixelOffsetMode = Me.PixelOffsetMode

                g.ScaleTransform(scale, scale)
                g.TranslateTransform(-bounds.X, -bounds.Y)

                Dim savedOrigin As PointF = myOrigin
                Dim savedHorizScale As Single = myHorizScale
                Dim savedVertScale As Single = myVertScale
                Dim oldbordersize As Size = myBorderSize
                Dim savedRect As Rectangle = myDisplayRectangle

                myOrigin = New PointF(bounds.X, bounds.Y)
                myHorizScale = scale
                myVertScale = scale
                myBorderSize = New Size(0, 0)
                myViewSize = New Size(bmpWidth, bmpHeight)
                myDisplayRectangle = New Rectangle(0, 0, bmpWidth, bmpHeight)

                Try
                    If paper Then
                        Dim docbounds As RectangleF = bounds
                        GoObject.InflateRect(docbounds, 1.0F, 1.0F)
                        PaintPaperColor(g, docbounds)
                    End If

                    For Each obj As GoObject In coll
                        If obj.CanView() Then
                            obj.Paint(g, Me)
                        End If
                    Next obj
                Finally
                    myOrigin = savedOrigin
                    myHorizScale = savedHorizScale
                    myVertScale = savedVertScale
                    myBorderSize = oldbordersize
                    myViewSize = New Size(-1, -1)
                    myDisplayRectangle = savedRect
                End Try

                g.Dispose()

                Return bmp

            End SyncLock
        End Function

#End Region

#Region "Serialization"

        ''' <summary>
        ''' Populate a serialization information object with the data needed to serialize the target object.
        ''' </summary>
        ''' <param name="info">The serialization information object to populate.</param>
        ''' <param name="context">The destination context of the serialization.</param>
        <SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter:=True)> _
        Public Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            ' UI objects
            info.AddValue("EnableViewState", Me.EnableViewState)
            info.AddValue("ID", Me.ID)
            info.AddValue("AccessKey", Me.AccessKey)
            info.AddValue("BackColor", Me.BackColor)
            info.AddValue("BorderColor", Me.BorderColor)
            info.AddValue("BorderStyle", CObj(Me.BorderStyle))
            info.AddValue("BorderWidth", New GoWebUnit(Me.BorderWidth))
            info.AddValue("CssClass", Me.CssClass)
            info.AddValue("Enabled", Me.Enabled)
            info.AddValue("ForeColor", Me.ForeColor)
            info.AddValue("Height", New GoWebUnit(Me.Height))
            info.AddValue("TabIndex", Me.TabIndex)
            info.AddValue("ToolTip", Me.ToolTip)
            info.AddValue("Width", New GoWebUnit(Me.Width))

            ' Private fields
            info.AddValue("myBorderSize", myBorderSize)
            info.AddValue("myScrollMarginBackgroundColor", myScrollMarginBackgroundColor)
            info.AddValue("myScrollMarginForegroundColor", myScrollMarginForegroundColor)
            info.AddValue("myShowsVerticalScrollButtons", myShowsVerticalScrollButtons)
            info.AddValue("myShowsHorizontalScrollButtons", myShowsHorizontalScrollButtons)
            info.AddValue("myScrollMarginToolTip", myScrollMarginToolTip)
            info.AddValue("myDataRenderer", myDataRenderer)
            info.AddValue("myScriptFile", myScriptFile)
            info.AddValue("myCssFile", myCssFile)
            info.AddValue("myAlt", myAlt)
            info.AddValue("myImagePage", myImagePage)
            info.AddValue("myImageFormat", StoreImageFormat(myImageFormat))
            info.AddValue("myNoPost", myNoPost)
            info.AddValue("mySessionViewID", mySessionViewID)

            info.AddValue("myRenderCount", myRenderCount)
            info.AddValue("mySafeID", mySafeID)

            info.AddValue("myDocument", myDocument)
            info.AddValue("mySelection", mySelection)
            info.AddValue("myMaximumSelectionCount", myMaximumSelectionCount)
            info.AddValue("mySelectInRectangleStyle", CObj(mySelectInRectangleStyle))
            info.AddValue("myPrimarySelectionColor", myPrimarySelectionColor)
            info.AddValue("mySecondarySelectionColor", mySecondarySelectionColor)
            info.AddValue("myNoFocusSelectionColor", myNoFocusSelectionColor)
            info.AddValue("myResizeHandleSize", myResizeHandleSize)
            info.AddValue("myResizeHandlePenWidth", myResizeHandlePenWidth)
            info.AddValue("myBoundingHandlePenWidth", myBoundingHandlePenWidth)
            info.AddValue("myHidesSelection", myHidesSelection)
            info.AddValue("myDisableKeys", CObj(myDisableKeys))
            info.AddValue("myArrowMoveSmall", myArrowMoveSmall)
            info.AddValue("myArrowMoveLarge", myArrowMoveLarge)

            info.AddValue("myLayers", myLayers)
            info.AddValue("myBackgroundLayer", myBackgroundLayer)
            info.AddValue("myScrollSmallChange", myScrollSmallChange)
            info.AddValue("myAutoPanRegion", myAutoPanRegion)
            info.AddValue("myShowsNegativeCoordinates", myShowsNegativeCoordinates)
            info.AddValue("myOrigin", myOrigin)
            info.AddValue("myHorizScale", myHorizScale)
            info.AddValue("myVertScale", myVertScale)
            info.AddValue("myViewSize", myViewSize)
            info.AddValue("myDisplayRectangle", myDisplayRectangle)

            info.AddValue("mySmoothingMode", CObj(mySmoothingMode))
            info.AddValue("myTextRenderingHint", CObj(myTextRenderingHint))
            info.AddValue("myInterpolationMode", CObj(myInterpolationMode))
            info.AddValue("myCompositingQuality", CObj(myCompositingQuality))
            info.AddValue("myPixelOffsetMode", CObj(myPixelOffsetMode))

            info.AddValue("myAllowSelect", myAllowSelect)
            info.AddValue("myAllowMove", myAllowMove)
            info.AddValue("myAllowCopy", myAllowCopy)
            info.AddValue("myAllowResize", myAllowResize)
            info.AddValue("myAllowReshape", myAllowReshape)
            info.AddValue("myAllowDelete", myAllowDelete)
            info.AddValue("myAllowInsert", myAllowInsert)
            info.AddValue("myAllowLink", myAllowLink)
            info.AddValue("myAllowEdit", myAllowEdit)
            info.AddValue("myAllowMouse", myAllowMouse)
            info.AddValue("myAllowKey", myAllowKey)
            info.AddValue("myFirstInput", myFirstInput)
            info.AddValue("myLastInput", myLastInput)

            ' not including the cached myBuffer
            info.AddValue("myTool", myTool)
            info.AddValue("myDefaultTool", myDefaultTool)
            info.AddValue("myMouseDownTools", myMouseDownTools)
            info.AddValue("myMouseMoveTools", myMouseMoveTools)
            info.AddValue("myMouseUpTools", myMouseUpTools)
            info.AddValue("myDragsRealtime", myDragsRealtime)
            info.AddValue("myDragRoutesRealtime", myDragRoutesRealtime)
            info.AddValue("myPortGravity", myPortGravity)
            info.AddValue("myNewLinkPrototype", myNewLinkPrototype)

            info.AddValue("myBackgroundGrid", myBackgroundGrid)
            info.AddValue("mySheet", mySheet)
            info.AddValue("mySheetStyle", CObj(mySheetStyle))
            info.AddValue("mySheetRoom", mySheetRoom)
            info.AddValue("myShadowOffset", myShadowOffset)
            info.AddValue("myShadowColor", myShadowColor)
            info.AddValue("myPaintNothingScale", myPaintNothingScale)
            info.AddValue("myPaintGreekScale", myPaintGreekScale)
        End Sub


#End Region 'Serialization

#Region "Shadow methods"

        ''' <summary>
        ''' Get the SolidBrush that <see cref="GoView">GoView</see> will use to paint an object's
        ''' shadow fill for the given <see cref="GoObject">GoObject</see>.
        ''' </summary>
        ''' <remarks>
        ''' The brush is cached and reused while the shadow color stays the same.
        ''' </remarks>
        Public Overridable Function GetShadowBrush(ByVal obj As GoObject) As SolidBrush
            If myShadowBrush Is Nothing OrElse myShadowBrush.Color <> Me.ShadowColor Then
                If myShadowBrush IsNot Nothing Then
                    myShadowBrush.Dispose()
                End If
                myShadowBrush = New SolidBrush(Me.ShadowColor)
            End If
            Return myShadowBrush
        End Function

        ''' <summary>
        ''' Get the Pen that <see cref="GoView">GoView</see> will use to paint an object's
        ''' shadow outline for the given <see cref="GoObject">GoObject</see>.
        ''' </summary>
        ''' <remarks>
        ''' The pen is cached and reused while the shadow color and width stay the same.
        ''' </remarks>
        Public Overridable Function GetShadowPen(ByVal obj As GoObject, ByVal width As Single) As Pen
            If myShadowPen Is Nothing OrElse myShadowPen.Color <> Me.ShadowColor OrElse GoShape.GetPenWidth(myShadowPen) <> width Then
                If myShadowPen IsNot Nothing Then
                    myShadowPen.Dispose()
                End If
                myShadowPen = GoShape.NewPen(Me.ShadowColor, width)
            End If
            Return myShadowPen
        End Function

#End Region 'Shadow methods

#Region "Events"

        ''' <summary>
        ''' Tries the named event on the object at the given view point and its parents,
        ''' then on this view, the page and the data renderer, and returns the first
        ''' one that handles it.
        ''' </summary>
        Friend Function HandleEvent(ByVal eventname As String, ByVal viewpt As Point) As Object
            ' a dotted prefix is split off at the last "."
            Dim iname As String = eventname
            Dim prefix As String = Nothing
            If iname.IndexOf("."c) >= 0 Then
                Dim i As Integer = iname.LastIndexOf("."c)
                prefix = iname.Substring(0, i)
                iname = iname.Substring(i + 1)
            End If

            Dim docpos As PointF = ConvertViewToDoc(viewpt)
            Dim obj As GoObject = PickObject(True, True, docpos, False)
            While Not (obj Is Nothing)
                Dim r As Object = TryEvent(obj, prefix, iname, docpos)
                If r IsNot Nothing Then
                    Return obj
                End If
                obj = obj.Parent
            End While

            Dim r1 As Object = TryEvent(Me, prefix, iname, docpos)
            If r1 IsNot Nothing Then Return Me

            Dim r11 As Object = TryEvent(Page, prefix, iname, docpos)
            If r11 IsNot Nothing Then Return Page

            Dim r3 As Object = TryEvent(DataRenderer, prefix, iname, docpos)
            If r3 IsNot Nothing Then Return DataRenderer

            Return Nothing
        End Function

        Protected Function HandleScroll(ByVal downPt As System.Drawing.Point, ByVal upPt As System.Drawing.Point, ByVal control As Boolean, ByVal shift As Boolean, ByVal alt As Boolean) As Boolean
            If Not Me.Enabled Then
                Return False
            End If
            'See if the mouse is outside the display rectangle
            Dim r As Rectangle = Me.DisplayRectangle
            If r.Contains(downPt) Then
                Return False
            End If

            Dim x As Integer = downPt.X
            Dim y As Integer = downPt.Y
            Dim w As Integer = CInt(Fix(Me.Width.Value))
            Dim h As Integer = CInt(Fix(Me.Height.Value))
            Dim ox As Integer = Me.myBorderSize.Width
            Dim oy As Integer = Me.myBorderSize.Height

            If r.Contains(downPt) OrElse r.Contains(upPt) Then
                Return False
            End If

            Dim dirx As Single = 0
            Dim diry As Single = 0
            If x < ox Then
                dirx = -1
                If y < oy Then
                    diry = -1
                ElseIf y >= h - oy Then
                    diry = 1
                Else
                    diry = 0
                End If
            ElseIf x >= w - ox Then
                dirx = 1
                If y < oy Then
                    diry = -1
                ElseIf y >= h - oy Then
                    diry = 1
                Else
                    diry = 0
                End If
            Else
                dirx = 0
                If y < oy Then
                    diry = -1
                ElseIf y >= h - oy Then
                    diry = 1
                Else
                    diry = 0
                End If
            End If

            If dirx <> 0 OrElse diry <> 0 Then
                ' is the scroll allowed?
                Dim r1 As Boolean = CanScroll(True, True) AndAlso Me.ShowsVerticalScrollButtons
                Dim r2 As Boolean = CanScroll(False, True) AndAlso Me.ShowsVerticalScrollButtons
                Dim r3 As Boolean = CanScroll(True, False) AndAlso Me.ShowsHorizontalScrollButtons
                Dim r4 As Boolean = CanScroll(False, False) AndAlso Me.ShowsHorizontalScrollButtons
                If dirx < 0 AndAlso Not r4 Then
                    Return True
                End If
                If dirx > 0 AndAlso Not r3 Then
                    Return True
                End If
                If diry < 0 AndAlso Not r2 Then
                    Return True
                End If
                If diry > 0 AndAlso Not r1 Then
                    Return True
                End If
                If control Then
                    dirx *= 10
                    diry *= 10
                End If
                If shift Then
                    Me.ScrollPage(dirx, diry)
                Else
                    Me.ScrollLine(dirx, diry)
                End If
            End If

            Return True
        End Function

#End Region 'Events

#Region "Initialization"

        Private Sub InitView(ByVal doc As GoDocument)
            myDocChangedEventHandler = New GoChangedEventHandler(AddressOf SafeOnDocumentChanged)
            myDocument = doc
            CreateView()
        End Sub

        Friend Function InitAllowDrop(ByVal dnd As Boolean) As Boolean
            Return False
        End Function

#End Region 'Initialization

#Region "Updating"

        ''' <summary>
        ''' Resets the <see cref="GoView.Layers">Layers</see> collection to contain the same
        ''' layers that the <see cref="GoView.Document">Document</see> does.
        ''' </summary>
        ''' <remarks>
        ''' This clears the view's own layers, removes the layers that came from the
        ''' document, and calls
        ''' <see cref="GoLayerCollection.InsertDocumentLayerAfter">GoLayerCollection.InsertDocumentLayerAfter</see>
        ''' for each layer of the Document, in the same order.
        ''' Never call this method unless you do not require this view to
        ''' show its previous collection of layers.
        ''' </remarks>
        Public Overridable Sub InitializeLayersFromDocument()
            If Me.Layers IsNot Nothing Then
                Me.BeginUpdate()
                Dim viewDefaultLayer As GoLayer = Layers.[Default]
                Dim viewBackgroundLayer As GoLayer = BackgroundLayer
                Dim viewGrid As GoGrid = BackgroundGrid
                Dim viewSheet As GoSheet = Sheet

                For Each lay As GoLayer In Layers.CopyArray()
                    If lay.IsInView Then
                        lay.Clear()
                    Else
                        Layers.Remove(lay)
                    End If
                Next

                DocPosition = PointF.Empty

                For Each lay As GoLayer In Document.Layers
                    Layers.InsertDocumentLayerAfter(Nothing, lay)
                Next

                Layers.MoveAfter(Nothing, viewDefaultLayer)
                Layers.MoveBefore(Nothing, viewBackgroundLayer)

                viewBackgroundLayer.Add(viewGrid)
                viewBackgroundLayer.Add(viewSheet)
                Me.EndUpdate()
            End If
        End Sub

        ''' <summary>
        ''' This method does whatever is necessary to ensure that the given
        ''' rectangle is up-to-date on screen.
        ''' </summary>
        ''' <remarks>
        ''' This implementation does nothing.
        ''' </remarks>
        Public Overridable Sub Invalidate(ByVal rect As Rectangle)
        End Sub

#End Region 'Updating

#Region "Scrolling and zooming"

        ''' <summary>
        ''' Ensures that the given document position does not go beyond
        ''' the scrollable bounds of the document.
        ''' </summary>
        ''' <remarks>
        ''' For Home sheet style
        ''' (<see cref="GoSheetStyle.Home">GoSheetStyle.Home</see>), the position is
        ''' kept between the top left corner of the document and the farthest position
        ''' at which the view still shows the document's far edge.
        ''' For other sheet styles it doesn't limit anything.
        ''' </remarks>
        Public Overridable Function LimitDocPosition(ByVal p As PointF) As PointF
            If Me.SheetStyle = GoSheetStyle.Home Then
                Dim topleft As PointF = Me.DocumentTopLeft
                Dim docsize As SizeF = Me.DocumentSize
                Dim size As SizeF = Me.DocExtentSize

                Dim minX As Single = topleft.X + docsize.Width - size.Width
                If minX < topleft.X Then
                    p.X = topleft.X
                ElseIf p.X > minX AndAlso minX > topleft.X Then
                    p.X = minX
                ElseIf p.X < topleft.X Then
                    p.X = topleft.X
                End If

                Dim minY As Single = topleft.Y + docsize.Height - size.Height
                If minY < topleft.Y Then
                    p.Y = topleft.Y
                ElseIf p.Y > minY AndAlso minY > topleft.Y Then
                    p.Y = minY
                ElseIf p.Y < topleft.Y Then
                    p.Y = topleft.Y
                End If
            End If

            Return p
        End Function

        ''' <summary>
        ''' Ensures that the given scale does not go beyond reasonable bounds.
        ''' </summary>
        ''' <remarks>
        ''' This limits the <c>DocScale</c> to being at least 0.01 and at most 10,
        ''' each divided by the width of the <c>WorldScale</c>.
        ''' </remarks>
        Public Overridable Function LimitDocScale(ByVal s As Single) As Single
            Dim defunits As Single = Me.WorldScale.Width
            Dim low As Single = 0.01F / defunits
            Dim high As Single = 10.0F / defunits

            If s < low Then s = low
            If s > high Then s = high

            Return s
        End Function

#End Region ' scrolling and zooming

#Region "load private things"

        Private Shared Function LoadImageFormat(ByVal i As Integer) As ImageFormat
            Select Case i
                Case 1
                    Return ImageFormat.Gif
                Case 2
                    Return ImageFormat.Png
                Case Else
                    Return ImageFormat.Jpeg
            End Select
        End Function


#End Region


    End Class


End Namespace

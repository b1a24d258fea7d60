Imports System.Drawing

Namespace GoWeb

    ''' <summary>
    ''' A diagram: layers of objects, a Changed event that reports every change, transactions and
    ''' undo through an optional GoUndoManager, copying and link routing.
    ''' </summary>
    <Serializable()> _
    Public Class GoDocument
        Implements IGoCollection, IGoLayerCollectionContainer, IGoLayerAbilities

        ''' <summary>
        ''' Records with this hint are undone and redone by the changed GoObject itself (see
        ''' GoChangedEventArgs.Apply). Every other hint reaches ChangeValue here, which acts only on
        ''' 902 and 903.
        ''' </summary>
        Public Const ChangedObject As Integer = 901
        ''' <summary>An object was added to a layer: newI its index, newVal the layer.</summary>
        Public Const InsertedLayerObject As Integer = 902
        ''' <summary>An object was removed from a layer: oldI its index, oldVal the layer.</summary>
        Public Const RemovedLayerObject As Integer = 903
        ''' <summary>
        ''' ChangeValue has no case for these hints or for LayoutHint, so undoing or redoing such a
        ''' record changes nothing in the document.
        ''' </summary>
        Public Const StartedTransaction As Integer = 104
        Public Const FinishedTransaction As Integer = 105
        Public Const AbortedTransaction As Integer = 106
        Public Const LayoutHint As Integer = 220

        ''' <summary>
        ''' The layers are bound to this document first. The links layer then starts as the default
        ''' layer, so links and other objects share one layer until LinksLayer is set.
        ''' </summary>
        Public Sub New()
            myLayers = New GoLayerCollection()
            myLayers.init(Me)
            myLinksLayer = myLayers.Default
        End Sub

#Region " Layers and objects "

        Public ReadOnly Property Layers() As GoLayerCollection Implements IGoLayerCollectionContainer.Layers
            Get
                Return myLayers
            End Get
        End Property

        Public ReadOnly Property DefaultLayer() As GoLayer
            Get
                Return myLayers.Default
            End Get
        End Property

        Public Property LinksLayer() As GoLayer
            Get
                Return myLinksLayer
            End Get
            Set(ByVal value As GoLayer)
                ' Nothing is ignored, so Add and CopyFromCollection always find a layer for links.
                If value IsNot Nothing Then myLinksLayer = value
            End Set
        End Property

        Public Sub Add(ByVal obj As GoObject) Implements IGoCollection.Add
            If obj Is Nothing Then Return
            ' Objects implementing IGoLink go to the links layer and everything else to the
            ' default layer; the layer's Add does the actual insertion.
            If TypeOf obj Is IGoLink Then
                myLinksLayer.Add(obj)
            Else
                DefaultLayer.Add(obj)
            End If
        End Sub

        Public Sub Remove(ByVal obj As GoObject) Implements IGoCollection.Remove
            If obj Is Nothing Then Return
            ' An object belonging to another document, or to none, is left alone; otherwise the
            ' object removes itself.
            If obj.Document Is Me Then obj.Remove()
        End Sub

        Public Overridable Sub Clear() Implements IGoCollection.Clear
            ' The layers are walked over a copy of the collection. They stay in place and only
            ' lose their objects.
            For Each l As GoLayer In myLayers.CopyArray()
                l.Clear()
            Next
        End Sub

        Public Function Contains(ByVal obj As GoObject) As Boolean Implements IGoCollection.Contains
            ' Only top-level objects count, so a child inside a group reports False even though it
            ' belongs to this document.
            Return obj IsNot Nothing AndAlso obj.IsTopLevel AndAlso obj.Document Is Me
        End Function

        Public Function CopyArray() As GoObject() Implements IGoCollection.CopyArray
            ' Objects are gathered layer by layer, in the order the layer collection enumerates
            ' them, into a new array that later changes do not affect.
            Dim a As New ArrayList()
            For Each l As GoLayer In myLayers
                a.AddRange(l.CopyArray())
            Next
            Return CType(a.ToArray(GetType(GoObject)), GoObject())
        End Function

        Public ReadOnly Property Count() As Integer Implements IGoCollection.Count
            Get
                ' Every layer is walked on each call and their counts summed; IsEmpty relies on
                ' this.
                Dim n As Integer = 0
                For Each l As GoLayer In myLayers
                    n += l.Count
                Next
                Return n
            End Get
        End Property

        Public ReadOnly Property First() As GoObject Implements IGoCollection.First
            Get
                ' Returns the first object of the first layer that holds any, or Nothing when all
                ' layers are empty. Last mirrors this, walking the layers backwards.
                For Each l As GoLayer In myLayers
                    If Not l.IsEmpty Then Return l.First
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Last() As GoObject Implements IGoCollection.Last
            Get
                For Each l As GoLayer In myLayers.Backwards
                    If Not l.IsEmpty Then Return l.Last
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IsEmpty() As Boolean Implements IGoCollection.IsEmpty
            Get
                Return Count = 0
            End Get
        End Property

        Public ReadOnly Property Backwards() As IEnumerable Implements IGoCollection.Backwards
            Get
                ' The full array is built and then reversed, so the last object of the last layer
                ' comes first.
                Dim a As GoObject() = CopyArray()
                Array.Reverse(a)
                Return a
            End Get
        End Property

        ''' <summary>The top-level objects of all layers, bottom layer first.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Enumeration runs over a snapshot, so objects may be added or removed inside a For
            ' Each without breaking it.
            Return CopyArray().GetEnumerator()
        End Function

        ''' <summary>Creates, by Identifier, the layers of other that this document lacks.</summary>
        Public Sub MergeLayersFrom(ByVal other As GoDocument)
            ' The other document's layers are walked in order. Each one missing here is created
            ' right after the layer matched or created for its predecessor, which keeps their
            ' relative order: with layers A, C here and A, B, C in other, B is created after A.
            ' Existing layers are not moved.
            If other Is Nothing Then Return
            Dim prev As GoLayer = Nothing
            For Each ol As GoLayer In other.Layers
                Dim mine As GoLayer = myLayers.Find(ol.Identifier)
                If mine Is Nothing Then
                    mine = myLayers.CreateNewLayerAfter(prev)
                    mine.Identifier = ol.Identifier
                End If
                prev = mine
            Next
        End Sub

#End Region

#Region " Changes and undo "

        ''' <summary>
        ''' Handlers are not serialised, so after deserialisation this field is Nothing until
        ''' OnDeserializedDocument reattaches the undo manager.
        ''' </summary>
        <NonSerialized()> _
        Private myChangedHandlers As GoChangedEventHandler

        ''' <summary>
        ''' A custom event keeps the handlers in the field above, so the NonSerialized attribute can
        ''' apply to them.
        ''' </summary>
        Public Custom Event Changed As GoChangedEventHandler
            AddHandler(ByVal value As GoChangedEventHandler)
                myChangedHandlers = CType([Delegate].Combine(myChangedHandlers, value), GoChangedEventHandler)
            End AddHandler
            RemoveHandler(ByVal value As GoChangedEventHandler)
                myChangedHandlers = CType([Delegate].Remove(myChangedHandlers, value), GoChangedEventHandler)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GoChangedEventArgs)
                ' Handlers run one after another on the calling thread, in the order they were
                ' added.
                If myChangedHandlers IsNot Nothing Then myChangedHandlers.Invoke(sender, e)
            End RaiseEvent
        End Event

        Protected Overridable Sub OnChanged(ByVal e As GoChangedEventArgs)
            RaiseEvent Changed(Me, e)
        End Sub

        Public Sub RaiseChanged(ByVal hint As Integer, ByVal subhint As Integer, ByVal obj As Object, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As RectangleF)
            ' With no listener at all, not even an undo manager, no record object is built and the
            ' change is recorded nowhere.
            If myChangedHandlers Is Nothing Then Return
            Dim e As New GoChangedEventArgs()
            e.Hint = hint
            e.SubHint = subhint
            e.Object = obj
            ' Document is always this one, which is what GoChangedEventArgs.CanUndo tests.
            e.Document = Me
            e.OldInt = oldI
            e.OldValue = oldVal
            e.OldRect = oldRect
            e.NewInt = newI
            e.NewValue = newVal
            e.NewRect = newRect
            OnChanged(e)
        End Sub

        Public Sub RaiseChanging(ByVal hint As Integer, ByVal subhint As Integer, ByVal obj As Object)
            ' A "changing" notice carries no values: zero ints, Nothing values and
            ' GoObject.NullRect on both sides.
            RaiseChanged(hint, subhint, obj, 0, Nothing, GoObject.NullRect, 0, Nothing, GoObject.NullRect)
        End Sub

        ''' <summary>Undoes or redoes a document-level record (a layer insertion or removal).</summary>
        Public Overridable Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            Dim obj As GoObject = e.GoObject
            Select Case e.Hint
                Case InsertedLayerObject
                    ' Undoing an insertion removes the object, and redoing it puts the object back
                    ' at NewInt. A removal is the mirror: undo reinserts at OldInt and redo
                    ' removes again. So an object inserted at index 2 is removed by undo and
                    ' returned to index 2 by redo.
                    Dim layer As GoLayer = CType(e.NewValue, GoLayer)
                    If undo Then
                        layer.Remove(obj)
                    Else
                        layer.InsertAt(e.NewInt, obj)
                    End If
                Case RemovedLayerObject
                    Dim layer As GoLayer = CType(e.OldValue, GoLayer)
                    If undo Then
                        layer.InsertAt(e.OldInt, obj)
                    Else
                        layer.Remove(obj)
                    End If
            End Select
        End Sub

        Public Property UndoManager() As GoUndoManager
            Get
                Return myUndoManager
            End Get
            Set(ByVal value As GoUndoManager)
                Dim old As GoUndoManager = myUndoManager
                ' Assigning the same manager does nothing, which keeps its handler from being
                ' subscribed twice.
                If old Is value Then Return
                If old IsNot Nothing Then
                    ' The old manager is unhooked before the new one is hooked. Each new manager
                    ' is told about the document before it starts receiving Changed records.
                    RemoveHandler Changed, AddressOf old.DocumentChanged
                    old.RemoveDocument(Me)
                End If
                myUndoManager = value
                If value IsNot Nothing Then
                    value.AddDocument(Me)
                    AddHandler Changed, AddressOf value.DocumentChanged
                End If
            End Set
        End Property

        ''' <summary>The Changed handlers are not serialised: a copy (the view kept in the session) listens to its undo manager again.</summary>
        <System.Runtime.Serialization.OnDeserialized()> _
        Private Sub OnDeserializedDocument(ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Restores the one subscription lost with the handlers; any other listener must
            ' subscribe again itself.
            If myUndoManager IsNot Nothing Then AddHandler Changed, AddressOf myUndoManager.DocumentChanged
        End Sub

        Public Property SkipsUndoManager() As Boolean
            Get
                Return mySkipsUndoManager
            End Get
            Set(ByVal value As Boolean)
                mySkipsUndoManager = value
            End Set
        End Property

        Public Overridable Function StartTransaction() As Boolean
            ' Without an undo manager every transaction call returns False; otherwise the
            ' manager's own result passes through.
            If myUndoManager Is Nothing Then Return False
            Return myUndoManager.StartTransaction()
        End Function

        Public Overridable Function FinishTransaction(ByVal tname As String) As Boolean
            If myUndoManager Is Nothing Then Return False
            Return myUndoManager.FinishTransaction(tname)
        End Function

        Public Overridable Function AbortTransaction() As Boolean
            If myUndoManager Is Nothing Then Return False
            Return myUndoManager.AbortTransaction()
        End Function

        Public Overridable Function CanUndo() As Boolean
            Return myUndoManager IsNot Nothing AndAlso myUndoManager.CanUndo()
        End Function

        Public Overridable Function CanRedo() As Boolean
            Return myUndoManager IsNot Nothing AndAlso myUndoManager.CanRedo()
        End Function

        Public Overridable Sub Undo()
            ' Undo and Redo do nothing when no manager is set or when it has nothing to undo or
            ' redo.
            If CanUndo() Then myUndoManager.Undo()
        End Sub

        Public Overridable Sub Redo()
            If CanRedo() Then myUndoManager.Redo()
        End Sub

#End Region

#Region " Permissions "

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

        Public Property AllowDelete() As Boolean
            Get
                Return myAllowDelete
            End Get
            Set(ByVal value As Boolean)
                myAllowDelete = value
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

        Public Function CanSelectObjects() As Boolean Implements IGoLayerAbilities.CanSelectObjects
            Return myAllowSelect
        End Function

        Public Function CanMoveObjects() As Boolean Implements IGoLayerAbilities.CanMoveObjects
            Return myAllowMove
        End Function

        Public Function CanCopyObjects() As Boolean Implements IGoLayerAbilities.CanCopyObjects
            Return myAllowCopy
        End Function

        Public Function CanResizeObjects() As Boolean Implements IGoLayerAbilities.CanResizeObjects
            ' Resizing and reshaping share one flag, so they are allowed or refused together.
            Return myAllowResize
        End Function

        Public Function CanReshapeObjects() As Boolean Implements IGoLayerAbilities.CanReshapeObjects
            Return myAllowResize
        End Function

        Public Function CanDeleteObjects() As Boolean Implements IGoLayerAbilities.CanDeleteObjects
            Return myAllowDelete
        End Function

        Public Function CanInsertObjects() As Boolean Implements IGoLayerAbilities.CanInsertObjects
            Return myAllowInsert
        End Function

        Public Function CanLinkObjects() As Boolean Implements IGoLayerAbilities.CanLinkObjects
            Return myAllowLink
        End Function

        Public Function CanEditObjects() As Boolean Implements IGoLayerAbilities.CanEditObjects
            Return myAllowEdit
        End Function

#End Region

#Region " Copying "

        Public Overridable Function CreateCopyDictionary() As GoCopyDictionary
            Return New GoCopyDictionary()
        End Function

        ''' <summary>
        ''' Copies the objects of coll into the layers with the same Identifier, moved by offset.
        ''' </summary>
        Public Overridable Function CopyFromCollection(ByVal coll As IGoCollection, ByVal copyableOnly As Boolean, ByVal dragging As Boolean, ByVal offset As SizeF, ByVal env As GoCopyDictionary) As GoCopyDictionary
            ' When no dictionary is given, a fresh one is made through the overridable
            ' CreateCopyDictionary. If coll is Nothing, that empty dictionary comes straight back.
            If env Is Nothing Then env = CreateCopyDictionary()
            If coll Is Nothing Then Return env
            Dim copies As New ArrayList()
            For Each obj As GoObject In coll
                ' Objects that refuse copying are skipped only when copyableOnly is set.
                If copyableOnly AndAlso Not obj.CanCopy() Then Continue For
                Dim c As GoObject = obj.CopyObject(env)
                ' Each original is kept with its copy, so the second pass can look up the
                ' original's layer.
                If c IsNot Nothing Then copies.Add(New Object() {obj, c})
            Next
            ' Delayed copies are finished only after every object in coll has been copied, and
            ' before any copy is placed.
            env.FinishDelayedCopies()
            For Each pair As Object() In copies
                Dim orig As GoObject = CType(pair(0), GoObject)
                Dim c As GoObject = CType(pair(1), GoObject)
                ' A copy that already has a parent or a layer was placed during copying and is not
                ' added again.
                If c.Parent IsNot Nothing OrElse c.Layer IsNot Nothing Then Continue For
                Dim layer As GoLayer = Nothing
                ' The layer is matched by the Identifier of the original's layer. Without a match,
                ' links go to the links layer and other copies to the default layer.
                If orig.Layer IsNot Nothing Then layer = myLayers.Find(orig.Layer.Identifier)
                If layer Is Nothing Then layer = If(TypeOf c Is IGoLink, myLinksLayer, DefaultLayer)
                ' A zero offset leaves Bounds untouched; otherwise only the position moves. For
                ' example, bounds (10, 20, 50, 30) with offset (5, -5) become (15, 15, 50, 30).
                If offset.Width <> 0 OrElse offset.Height <> 0 Then
                    Dim b As RectangleF = c.Bounds
                    c.Bounds = New RectangleF(b.X + offset.Width, b.Y + offset.Height, b.Width, b.Height)
                End If
                layer.Add(c)
            Next
            Return env
        End Function

#End Region

#Region " Routing "

        Public Property SuspendsRouting() As Boolean
            Get
                Return mySuspendsRouting
            End Get
            Set(ByVal value As Boolean)
                mySuspendsRouting = value
            End Set
        End Property

        ''' <summary>
        ''' old is the flag value saved before routing was suspended. Routing is redone over coll
        ''' only when restoring that value turns routing back on.
        ''' </summary>
        Public Sub ResumeRouting(ByVal old As Boolean, ByVal coll As IGoCollection)
            mySuspendsRouting = old
            If Not old Then DoDelayedRouting(coll)
        End Sub

        ''' <summary>
        ''' Re-routes the links in coll and those attached to the nodes in coll.
        ''' </summary>
        Public Sub DoDelayedRouting(ByVal coll As IGoCollection)
            Dim links As New ArrayList()
            Dim objs As IEnumerable = coll
            ' A coll of Nothing means the whole document.
            If coll Is Nothing Then objs = Me
            ' All links are gathered first and routed afterwards, so a link reached through
            ' several objects is updated only once.
            For Each obj As GoObject In objs
                CollectLinks(obj, links)
            Next
            For Each r As IGoRoutable In links
                r.UpdateRoute()
            Next
        End Sub

        Private Shared Sub CollectLinks(ByVal obj As GoObject, ByVal links As ArrayList)
            ' A routable object is collected itself and not searched further. A port contributes
            ' its routable links, and a group is searched through its children at any depth.
            If TypeOf obj Is IGoRoutable Then
                If Not links.Contains(obj) Then links.Add(obj)
                Return
            End If
            Dim port As IGoPort = TryCast(obj, IGoPort)
            If port IsNot Nothing Then
                For Each l As IGoLink In port.Links
                    Dim r As IGoRoutable = TryCast(l, IGoRoutable)
                    If r IsNot Nothing AndAlso Not links.Contains(r) Then links.Add(r)
                Next
            End If
            Dim g As GoGroup = TryCast(obj, GoGroup)
            If g IsNot Nothing Then
                For Each child As GoObject In g
                    CollectLinks(child, links)
                Next
            End If
        End Sub

#End Region

#Region " Extent "

        Public Property TopLeft() As PointF
            Get
                Return myTopLeft
            End Get
            Set(ByVal value As PointF)
                myTopLeft = value
            End Set
        End Property

        Public Property Size() As SizeF
            Get
                Return mySize
            End Get
            Set(ByVal value As SizeF)
                mySize = value
            End Set
        End Property

        Public Property FixedSize() As Boolean
            Get
                Return myFixedSize
            End Get
            Set(ByVal value As Boolean)
                myFixedSize = value
            End Set
        End Property

        Public Property PaperColor() As Color
            Get
                Return myPaperColor
            End Get
            Set(ByVal value As Color)
                myPaperColor = value
            End Set
        End Property

        Public ReadOnly Property WorldScale() As SizeF
            Get
                ' The scale is fixed at 1 by 1, whatever else is set.
                Return New SizeF(1, 1)
            End Get
        End Property

        Public Property Name() As String
            Get
                Return myName
            End Get
            Set(ByVal value As String)
                myName = value
            End Set
        End Property

        ''' <summary>
        ''' Grows Size (unless FixedSize) to hold every object; called as objects come and go.
        ''' </summary>
        Public Sub UpdateDocumentBounds()
            If myFixedSize Then Return
            ' With no visible object, ComputeBounds returns an empty rectangle at (0, 0), which
            ' still takes part in the Min and Max below.
            Dim r As RectangleF = ComputeBounds()
            ' Both far edges are taken before TopLeft moves, so the old right and bottom edges
            ' survive and the extent only grows. For example, TopLeft (0, 0), size (100, 100) and
            ' object bounds (-10, 20, 50, 200) give TopLeft (-10, 0) and size (110, 220).
            Dim x2 As Single = Math.Max(myTopLeft.X + mySize.Width, r.Right)
            Dim y2 As Single = Math.Max(myTopLeft.Y + mySize.Height, r.Bottom)
            myTopLeft = New PointF(Math.Min(myTopLeft.X, r.X), Math.Min(myTopLeft.Y, r.Y))
            mySize = New SizeF(x2 - myTopLeft.X, y2 - myTopLeft.Y)
        End Sub

        Public Function ComputeBounds() As RectangleF
            Return ComputeBounds(Me, Nothing)
        End Function

        ''' <summary>The union of the paint bounds of the visible objects of coll.</summary>
        Public Shared Function ComputeBounds(ByVal coll As IGoCollection, ByVal view As GoView) As RectangleF
            ' The first visible object seeds the union, so an empty rectangle at the origin is
            ' never merged in. Invisible objects are skipped, and an empty or Nothing coll gives
            ' RectangleF.Empty.
            Dim first As Boolean = True
            Dim r As RectangleF = RectangleF.Empty
            If coll Is Nothing Then Return r
            For Each obj As GoObject In coll
                If Not obj.Visible Then Continue For
                ' Paint bounds may reach past Bounds. view is passed through, and it is Nothing
                ' when the document computes its own bounds.
                Dim b As RectangleF = obj.ExpandPaintBounds(obj.Bounds, view)
                If first Then
                    r = b
                    first = False
                Else
                    r = RectangleF.Union(r, b)
                End If
            Next
            Return r
        End Function

#End Region

        Private myLayers As GoLayerCollection
        Private myLinksLayer As GoLayer
        Private myUndoManager As GoUndoManager
        Private mySkipsUndoManager As Boolean
        Private mySuspendsRouting As Boolean
        Private myTopLeft As PointF
        Private mySize As SizeF
        Private myFixedSize As Boolean
        Private myPaperColor As Color = Color.Empty
        Private myName As String = ""
        ''' <summary>
        ''' Every permission flag starts True, so a new document allows every operation until a flag
        ''' is turned off.
        ''' </summary>
        Private myAllowSelect As Boolean = True
        Private myAllowMove As Boolean = True
        Private myAllowCopy As Boolean = True
        Private myAllowResize As Boolean = True
        Private myAllowDelete As Boolean = True
        Private myAllowInsert As Boolean = True
        Private myAllowLink As Boolean = True
        Private myAllowEdit As Boolean = True
    End Class

End Namespace

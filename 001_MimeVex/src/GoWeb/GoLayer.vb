Imports System.Drawing

Namespace GoWeb

    ''' <summary>
    ''' A z-ordered list of top-level objects, owned by a document or by a view.
    ''' </summary>
    <Serializable()> _
    Public Class GoLayer
        Implements IGoCollection

        ''' <summary>
        ''' The owner's runtime type alone decides IsInDocument, IsInView, Document, View and
        ''' Abilities; an owner that is neither a GoDocument nor a GoView makes both tests False and
        ''' both properties Nothing.
        ''' </summary>
        Friend Sub New(ByVal owner As Object)
            myOwner = owner
        End Sub

        Public ReadOnly Property IsInDocument() As Boolean
            Get
                Return TypeOf myOwner Is GoDocument
            End Get
        End Property

        Public ReadOnly Property IsInView() As Boolean
            Get
                Return TypeOf myOwner Is GoView
            End Get
        End Property

        Public ReadOnly Property Document() As GoDocument
            Get
                Return TryCast(myOwner, GoDocument)
            End Get
        End Property

        Public ReadOnly Property View() As GoView
            Get
                Return TryCast(myOwner, GoView)
            End Get
        End Property

        Friend ReadOnly Property Abilities() As IGoLayerAbilities
            Get
                Return TryCast(myOwner, IGoLayerAbilities)
            End Get
        End Property

        ''' <summary>
        ''' GoLayerCollection.Find matches this with Object.Equals; a document's default layer gets
        ''' 0 and layers made by CreateNewLayerAfter on a document get 1, 2, 3 and so on.
        ''' </summary>
        Public Property Identifier() As Object
            Get
                Return myIdentifier
            End Get
            Set(ByVal value As Object)
                myIdentifier = value
            End Set
        End Property

        ''' <summary>
        ''' When False, Paint returns at once and draws none of the layer's objects; the objects
        ''' stay in the layer.
        ''' </summary>
        Public Property AllowView() As Boolean
            Get
                Return myAllowView
            End Get
            Set(ByVal value As Boolean)
                myAllowView = value
            End Set
        End Property

        Public Function CanViewObjects() As Boolean
            Return myAllowView
        End Function

#Region " Objects "

        ''' <summary>Adds obj on top; Nothing is ignored.</summary>
        Public Sub Add(ByVal obj As GoObject) Implements IGoCollection.Add
            If obj Is Nothing Then Return
            ' An object that is already top-level here stays where it is; Add does not raise it to
            ' the top.
            If obj.Layer Is Me AndAlso obj.IsTopLevel Then Return
            ' Index Count is the top, because Paint draws from index 0 upward.
            InsertAt(myObjects.Count, obj)
        End Sub

        ''' <summary>
        ''' Does nothing for Nothing or for an object already in the list; otherwise this is the
        ''' single place that puts an object into a layer, and Add relies on it.
        ''' </summary>
        Friend Sub InsertAt(ByVal index As Integer, ByVal obj As GoObject)
            If obj Is Nothing OrElse myObjects.Contains(obj) Then Return
            ' Detach runs before the object is put into this list, and SetLayer only after it.
            obj.Detach()
            ' Clamps the index into range: with 3 objects, 10 becomes 3 (the top) and -2 becomes 0
            ' (the bottom).
            index = Math.Max(0, Math.Min(index, myObjects.Count))
            myObjects.Insert(index, obj)
            obj.SetLayer(Me)
            ' Counts every insert and remove; GetEnumerator stores this count in the enumerator it
            ' returns.
            myChanges += 1
            Dim doc As GoDocument = Document
            ' Only layers owned by a document raise a change and update the document bounds;
            ' layers owned by a view change silently.
            If doc IsNot Nothing Then
                ' The new-value side of the record holds the index, this layer and the object's
                ' bounds; the old-value side is empty.
                doc.RaiseChanged(GoDocument.InsertedLayerObject, 0, obj, 0, Nothing, GoObject.NullRect, index, Me, obj.Bounds)
                doc.UpdateDocumentBounds()
            End If
        End Sub

        ''' <summary>
        ''' An object that is not in this list is ignored; the change record keeps the old index,
        ''' this layer and the bounds, mirroring InsertAt.
        ''' </summary>
        Public Sub Remove(ByVal obj As GoObject) Implements IGoCollection.Remove
            If obj Is Nothing Then Return
            Dim i As Integer = myObjects.IndexOf(obj)
            If i < 0 Then Return
            myObjects.RemoveAt(i)
            obj.SetLayer(Nothing)
            myChanges += 1
            Dim doc As GoDocument = Document
            If doc IsNot Nothing Then doc.RaiseChanged(GoDocument.RemovedLayerObject, 0, obj, i, Me, obj.Bounds, 0, Nothing, GoObject.NullRect)
        End Sub

        Public Sub Clear() Implements IGoCollection.Clear
            ' Removes from the top down, so each index left to visit is still valid and each
            ' removal raises its own change, starting with index Count - 1.
            For i As Integer = myObjects.Count - 1 To 0 Step -1
                Remove(CType(myObjects(i), GoObject))
            Next
        End Sub

        Public Function Contains(ByVal obj As GoObject) As Boolean Implements IGoCollection.Contains
            Return obj IsNot Nothing AndAlso myObjects.Contains(obj)
        End Function

        ''' <summary>
        ''' Returns -1 for an object that is not top-level in this layer.
        ''' </summary>
        Public Function IndexOf(ByVal obj As GoObject) As Integer
            Return myObjects.IndexOf(obj)
        End Function

        Public Function CopyArray() As GoObject() Implements IGoCollection.CopyArray
            Return CType(myObjects.ToArray(GetType(GoObject)), GoObject())
        End Function

        Public ReadOnly Property Count() As Integer Implements IGoCollection.Count
            Get
                Return myObjects.Count
            End Get
        End Property

        ''' <summary>
        ''' First is the bottom object and Last the top; both are Nothing when the layer is empty.
        ''' </summary>
        Public ReadOnly Property First() As GoObject Implements IGoCollection.First
            Get
                If myObjects.Count = 0 Then Return Nothing
                Return CType(myObjects(0), GoObject)
            End Get
        End Property

        Public ReadOnly Property Last() As GoObject Implements IGoCollection.Last
            Get
                If myObjects.Count = 0 Then Return Nothing
                Return CType(myObjects(myObjects.Count - 1), GoObject)
            End Get
        End Property

        Public ReadOnly Property IsEmpty() As Boolean Implements IGoCollection.IsEmpty
            Get
                Return myObjects.Count = 0
            End Get
        End Property

        ''' <summary>Bottom to top.</summary>
        Public Function GetEnumerator() As GoCollectionEnumerator
            ' The True flag walks from bottom to top, and the current change count goes into the
            ' enumerator's myOriginalChanges.
            Return New GoCollectionEnumerator(myObjects, True) With {.myOriginalChanges = myChanges}
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>Top to bottom.</summary>
        Public ReadOnly Property Backwards() As IEnumerable Implements IGoCollection.Backwards
            Get
                ' The False flag walks from top to bottom.
                Return New GoCollectionEnumerator(myObjects, False)
            End Get
        End Property

#End Region

#Region " Painting and picking "

        ''' <summary>Paints the visible objects that meet clip, bottom to top.</summary>
        Public Sub Paint(ByVal g As Graphics, ByVal view As GoView, ByVal clip As RectangleF)
            ' Objects are drawn in list order, so higher indexes paint over lower ones.
            If Not CanViewObjects() Then Return
            ' Walks over a copy, so the loop runs over the objects present when painting started,
            ' even if painting changes the layer.
            For Each obj As GoObject In myObjects.ToArray()
                If Not obj.CanView() Then Continue For
                ' The rectangle tested against clip is the one ExpandPaintBounds returns for this
                ' view, not the raw Bounds.
                Dim b As RectangleF = obj.ExpandPaintBounds(obj.Bounds, view)
                ' An empty clip paints every object; bounds with zero width or height are painted
                ' without the test, because IntersectsWith can report no overlap for such a
                ' rectangle.
                If clip.IsEmpty OrElse b.IntersectsWith(clip) OrElse b.Width = 0 OrElse b.Height = 0 Then
                    obj.Paint(g, view)
                End If
            Next
        End Sub

#End Region

        Private myOwner As Object
        Private myObjects As New ArrayList()
        Private myChanges As Integer
        Private myIdentifier As Object
        Private myAllowView As Boolean = True
    End Class

    ''' <summary>
    ''' The ordered layers of a document or a view (bottom first). A view's collection also holds
    ''' the document's own layer objects.
    ''' </summary>
    <Serializable()> _
    Public Class GoLayerCollection
        Implements IEnumerable

        ''' <summary>
        ''' Until one of the init overloads runs, the collection has no layers and Default is
        ''' Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' A view's default layer has no Identifier; a document's default layer gets 0.
        ''' </summary>
        Friend Sub init(ByVal view As GoView)
            myOwner = view
            myDefault = New GoLayer(view)
            myLayers.Add(myDefault)
        End Sub

        Friend Sub init(ByVal doc As GoDocument)
            myOwner = doc
            myDefault = New GoLayer(doc)
            myDefault.Identifier = 0
            myLayers.Add(myDefault)
        End Sub

        Public ReadOnly Property [Default]() As GoLayer
            Get
                Return myDefault
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return myLayers.Count
            End Get
        End Property

        ''' <summary>
        ''' If dest is Nothing or not in this collection, the new layer goes to the bottom; no
        ''' Identifier is assigned here.
        ''' </summary>
        Public Function CreateNewLayerBefore(ByVal dest As GoLayer) As GoLayer
            Dim l As New GoLayer(myOwner)
            Dim i As Integer = If(dest Is Nothing, 0, myLayers.IndexOf(dest))
            If i < 0 Then i = 0
            myLayers.Insert(i, l)
            Return l
        End Function

        Public Function CreateNewLayerAfter(ByVal dest As GoLayer) As GoLayer
            Dim l As New GoLayer(myOwner)
            ' Both statements after Then are conditional, so only document layers get an
            ' Identifier and only then does myNextId advance.
            If TypeOf myOwner Is GoDocument Then l.Identifier = myNextId : myNextId += 1
            ' If dest is missing, IndexOf returns -1, i becomes 0, and the check below sends the
            ' layer to the top; with [A, B, C], dest A gives index 1 and dest Nothing gives 3.
            Dim i As Integer = If(dest Is Nothing, myLayers.Count, myLayers.IndexOf(dest) + 1)
            If i <= 0 Then i = myLayers.Count
            myLayers.Insert(i, l)
            Return l
        End Function

        ''' <summary>Adds a document's layer to a view's list, after dest (Nothing = on top).</summary>
        Public Function InsertDocumentLayerAfter(ByVal dest As GoLayer, ByVal docLayer As GoLayer) As GoLayer
            If docLayer Is Nothing OrElse myLayers.Contains(docLayer) Then Return docLayer
            Dim i As Integer = If(dest Is Nothing, myLayers.Count, myLayers.IndexOf(dest) + 1)
            If i <= 0 Then i = myLayers.Count
            myLayers.Insert(i, docLayer)
            Return docLayer
        End Function

        ''' <summary>
        ''' Removes the layer first, so dest's index is looked up in the shorter list: moving A
        ''' after B in [A, B, C] leaves [B, C], B is at 0, and A goes in at 1, giving [B, A, C]; if
        ''' dest is Nothing or missing, the layer goes to the top.
        ''' </summary>
        Public Sub MoveAfter(ByVal dest As GoLayer, ByVal layer As GoLayer)
            If layer Is Nothing OrElse layer Is dest OrElse Not myLayers.Contains(layer) Then Return
            myLayers.Remove(layer)
            Dim i As Integer = If(dest Is Nothing, myLayers.Count, myLayers.IndexOf(dest) + 1)
            If i <= 0 Then i = myLayers.Count
            myLayers.Insert(i, layer)
        End Sub

        ''' <summary>
        ''' Same removal first; if dest is Nothing or missing, the layer goes to the bottom.
        ''' </summary>
        Public Sub MoveBefore(ByVal dest As GoLayer, ByVal layer As GoLayer)
            If layer Is Nothing OrElse layer Is dest OrElse Not myLayers.Contains(layer) Then Return
            myLayers.Remove(layer)
            Dim i As Integer = If(dest Is Nothing, 0, myLayers.IndexOf(dest))
            If i < 0 Then i = 0
            myLayers.Insert(i, layer)
        End Sub

        ''' <summary>
        ''' The default layer can never be removed; removing any other layer leaves its objects in
        ''' it.
        ''' </summary>
        Public Sub Remove(ByVal layer As GoLayer)
            If layer Is Nothing OrElse layer Is myDefault Then Return
            myLayers.Remove(layer)
        End Sub

        Public Function CopyArray() As GoLayer()
            Return CType(myLayers.ToArray(GetType(GoLayer)), GoLayer())
        End Function

        ''' <summary>
        ''' Searches from the bottom and returns the first match; Object.Equals compares boxed
        ''' values, so Find(0) finds a document's default layer.
        ''' </summary>
        Public Function Find(ByVal identifier As Object) As GoLayer
            For Each l As GoLayer In myLayers
                If Object.Equals(l.Identifier, identifier) Then Return l
            Next
            Return Nothing
        End Function

        Public Function IndexOf(ByVal layer As GoLayer) As Integer
            Return myLayers.IndexOf(layer)
        End Function

        ''' <summary>Sorts coll by layer order, then by place within the layer (top-level owners).</summary>
        Public Sub SortByZOrder(ByVal coll As GoCollection)
            If coll Is Nothing Then Return
            coll.Sort(New ZOrderComparer(Me))
        End Sub

        ''' <summary>
        ''' Returns an enumerator over a copy, so layers can be added or moved while the caller
        ''' walks them.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return myLayers.ToArray().GetEnumerator()
        End Function

        ''' <summary>
        ''' A reversed copy, so the top layer comes first.
        ''' </summary>
        Public ReadOnly Property Backwards() As IEnumerable
            Get
                Dim a As Object() = myLayers.ToArray()
                Array.Reverse(a)
                Return a
            End Get
        End Property

        <Serializable()> _
        Private Class ZOrderComparer
            Implements IComparer

            Public Sub New(ByVal layers As GoLayerCollection)
                myLayers = layers
            End Sub

            ''' <summary>
            ''' Compares the top-level owners, so two children of the same top-level object compare
            ''' as equal; an object in layer 0 at index 5 sorts before one in layer 1 at index 0.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim a As GoObject = CType(x, GoObject).TopLevelObject
                Dim b As GoObject = CType(y, GoObject).TopLevelObject
                Dim la As Integer = myLayers.IndexOf(a.Layer), lb As Integer = myLayers.IndexOf(b.Layer)
                If la <> lb Then Return la.CompareTo(lb)
                ' Objects with no layer both give index -1 and compare as equal.
                If a.Layer Is Nothing Then Return 0
                Return a.Layer.IndexOf(a).CompareTo(a.Layer.IndexOf(b))
            End Function

            Private myLayers As GoLayerCollection
        End Class

        Private myOwner As Object
        Private myLayers As New ArrayList()
        Private myDefault As GoLayer
        ''' <summary>
        ''' Starts at 1 because a document's default layer takes 0.
        ''' </summary>
        Private myNextId As Integer = 1
    End Class

End Namespace

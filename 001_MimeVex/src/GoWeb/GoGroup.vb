Imports System.Drawing

Namespace GoWeb

    ''' <summary>
    ''' An object made of ordered child objects. Its bounds are the union of the children, moving
    ''' it moves them, and it paints them in order.
    ''' </summary>
    <Serializable()> _
    Public Class GoGroup
        Inherits GoObject
        Implements IGoCollection

        ''' <summary>
        ''' This bit of InternalFlags stores AutoRescales. The constructor sets it, so new groups
        ''' rescale their children by default.
        ''' </summary>
        Private Const flagAutoRescales As Integer = 16

        Public Sub New()
            MyBase.New()
            InternalFlags = InternalFlags Or flagAutoRescales
            Resizable = False
        End Sub

#Region " Children "

        Public Overridable Sub Add(ByVal obj As GoObject) Implements IGoCollection.Add
            InsertAt(myObjects.Count, obj)
        End Sub

        ''' <summary>Adds obj as the child at index, taking it away from its old owner.</summary>
        Public Overridable Sub InsertAt(ByVal index As Integer, ByVal obj As GoObject)
            ' Nothing, the group itself and a child already present are ignored silently. A group
            ' that contains this one, directly or further up, raises an error instead, because
            ' inserting it would make a cycle.
            If obj Is Nothing OrElse obj Is Me OrElse myObjects.Contains(obj) Then Return
            If Me.IsChildOf(obj) Then Throw New ArgumentException("A group cannot hold one of its own parents")
            obj.Detach()
            ' Out-of-range indexes are clamped rather than rejected. With 2 children, -3 becomes 0
            ' and 99 becomes 2 (the end).
            index = Math.Max(0, Math.Min(index, myObjects.Count))
            myObjects.Insert(index, obj)
            obj.SetParent(Me)
            ' This counter is captured by each enumerator that GetEnumerator and Backwards create,
            ' along with the group. Every insert and removal bumps it.
            myChanges += 1
            ' Recording the index and the child lets ChangeValue undo the insert by removing the
            ' child, or redo it at the same index.
            Changed(InsertedObject, 0, Nothing, NullRect, index, obj, obj.Bounds)
            ' The myLayingOut flag keeps layout from re-entering. While LayoutChildren moves
            ' children, OnChildBoundsChanged returns early, and the Finally clears the flag even
            ' if layout throws.
            If Not Initializing AndAlso Not SuspendsUpdates AndAlso Not myLayingOut Then
                myLayingOut = True
                Try
                    LayoutChildren(obj)
                Finally
                    myLayingOut = False
                End Try
            End If
            InvalidBounds = True
        End Sub

        ''' <summary>Adds obj just before dest (Nothing = at the front, the bottom).</summary>
        Public Overridable Sub InsertBefore(ByVal dest As GoObject, ByVal obj As GoObject)
            ' If dest is not a child, IndexOf returns -1, which is raised to 0, so obj goes to the
            ' front.
            Dim i As Integer = If(dest Is Nothing, 0, myObjects.IndexOf(dest))
            If i < 0 Then i = 0
            InsertAt(i, obj)
        End Sub

        ''' <summary>Adds obj just after dest (Nothing = at the end, the top).</summary>
        Public Overridable Sub InsertAfter(ByVal dest As GoObject, ByVal obj As GoObject)
            ' If dest is not a child, IndexOf+1 gives 0, so obj goes to the end instead of the
            ' front. An empty list gives 0 either way.
            Dim i As Integer = If(dest Is Nothing, myObjects.Count, myObjects.IndexOf(dest) + 1)
            If i <= 0 Then i = myObjects.Count
            InsertAt(i, obj)
        End Sub

        Public Overridable Overloads Sub Remove(ByVal obj As GoObject) Implements IGoCollection.Remove
            If obj Is Nothing Then Return
            Dim i As Integer = myObjects.IndexOf(obj)
            If i < 0 Then Return
            myObjects.RemoveAt(i)
            obj.SetParent(Nothing)
            myChanges += 1
            ' Both the index and the old bounds are recorded, so undo can put the child back at
            ' the same position.
            Changed(RemovedObject, i, obj, obj.Bounds, 0, Nothing, NullRect)
            InvalidBounds = True
            If Not Initializing AndAlso Not SuspendsUpdates AndAlso Not myLayingOut Then
                myLayingOut = True
                Try
                    ' Nothing asks for a full layout, because the removed child no longer belongs
                    ' to the group.
                    LayoutChildren(Nothing)
                Finally
                    myLayingOut = False
                End Try
            End If
        End Sub

        Public Overridable Sub Clear() Implements IGoCollection.Clear
            ' Clear removes from the end so the remaining indexes stay valid. Each removal raises
            ' its own change record.
            For i As Integer = myObjects.Count - 1 To 0 Step -1
                Remove(CType(myObjects(i), GoObject))
            Next
        End Sub

        Public Function Contains(ByVal obj As GoObject) As Boolean Implements IGoCollection.Contains
            Return obj IsNot Nothing AndAlso myObjects.Contains(obj)
        End Function

        Public Function IndexOf(ByVal obj As GoObject) As Integer
            Return myObjects.IndexOf(obj)
        End Function

        Public Function CopyArray() As GoObject() Implements IGoCollection.CopyArray
            ' A snapshot array is returned. Code that sets children's bounds loops over this copy
            ' rather than the live list.
            Return CType(myObjects.ToArray(GetType(GoObject)), GoObject())
        End Function

        Public ReadOnly Property Count() As Integer Implements IGoCollection.Count
            Get
                Return myObjects.Count
            End Get
        End Property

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

        Default Public ReadOnly Property Item(ByVal index As Integer) As GoObject
            Get
                Return CType(myObjects(index), GoObject)
            End Get
        End Property

        Public Function GetEnumerator() As GoCollectionEnumerator
            Return New GoCollectionEnumerator(myObjects, True) With {.myOriginalGroup = Me, .myOriginalChanges = myChanges}
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public ReadOnly Property Backwards() As GoCollectionEnumerator
            Get
                Return New GoCollectionEnumerator(myObjects, False) With {.myOriginalGroup = Me, .myOriginalChanges = myChanges}
            End Get
        End Property

        Private ReadOnly Property IGoCollection_Backwards() As IEnumerable Implements IGoCollection.Backwards
            Get
                Return Backwards
            End Get
        End Property

#End Region

#Region " Layout "

        ''' <summary>Positions the children; Nothing means a full layout. The default does nothing.</summary>
        Public Overridable Sub LayoutChildren(ByVal childchanged As GoObject)
        End Sub

        Friend Sub OnChildBoundsChanged(ByVal child As GoObject, ByVal old As RectangleF)
            If SuspendsUpdates OrElse myLayingOut Then Return
            If Not Initializing Then
                myLayingOut = True
                Try
                    LayoutChildren(child)
                Finally
                    myLayingOut = False
                End Try
            End If
            InvalidBounds = True
            ' reading the bounds recomputes them and tells this group's own parent
            Dim b As RectangleF = Bounds
        End Sub

        Protected Overrides Function ComputeBounds() As RectangleF
            Dim first As Boolean = True
            ' An empty group keeps the base computation. Otherwise the result is the union of the
            ' children's bounds; for example, (0,0,10,10) and (20,5,10,10) give (0,0,30,15).
            Dim r As RectangleF = MyBase.ComputeBounds()
            For Each o As GoObject In myObjects
                Dim b As RectangleF = o.Bounds
                If first Then
                    r = b
                    first = False
                Else
                    r = RectangleF.Union(r, b)
                End If
            Next
            Return r
        End Function

        ''' <summary>
        ''' Moving the group moves the children; a change of size rescales them when AutoRescales.
        ''' </summary>
        Public Overrides Property Bounds() As RectangleF
            Get
                Return MyBase.Bounds
            End Get
            Set(ByVal value As RectangleF)
                Dim old As RectangleF = MyBase.Bounds
                ' Setting equal bounds does nothing, not even a change record.
                If old = value Then Return
                ' While the children are being moved, myLayingOut makes each child's bounds change
                ' skip layout in OnChildBoundsChanged.
                myLayingOut = True
                Try
                    ' A pure move, or any change on an empty group, shifts each child by the same
                    ' offset and keeps its size. Only a real change of size on a non-empty group
                    ' goes through RescaleChildren.
                    If old.Size = value.Size OrElse Count = 0 Then
                        Dim dx As Single = value.X - old.X, dy As Single = value.Y - old.Y
                        For Each o As GoObject In CopyArray()
                            Dim b As RectangleF = o.Bounds
                            o.Bounds = New RectangleF(b.X + dx, b.Y + dy, b.Width, b.Height)
                        Next
                    Else
                        ' RescaleChildren receives only the old rectangle, so the target is handed
                        ' over through this field.
                        myRescaleTo = value
                        RescaleChildren(old)
                    End If
                Finally
                    myLayingOut = False
                End Try
                MyBase.Bounds = value
                ' a new size gets a full layout of the children
                If old.Size <> value.Size AndAlso Not Initializing AndAlso Not SuspendsUpdates Then
                    myLayingOut = True
                    Try
                        LayoutChildren(Nothing)
                    Finally
                        myLayingOut = False
                    End Try
                End If
                InvalidBounds = True
            End Set
        End Property

        Protected Overridable Sub RescaleChildren(ByVal old As RectangleF)
            ' The target comes from myRescaleTo, so this method depends on the Bounds setter
            ' having filled that field just before.
            Dim value As RectangleF = myRescaleTo
            ' With AutoRescales off, the children are only shifted by the change of position,
            ' keeping their own sizes, even though the group's size changes.
            If Not AutoRescales Then
                Dim dx As Single = value.X - old.X, dy As Single = value.Y - old.Y
                For Each o As GoObject In CopyArray()
                    Dim b As RectangleF = o.Bounds
                    o.Bounds = New RectangleF(b.X + dx, b.Y + dy, b.Width, b.Height)
                Next
                Return
            End If
            ' Each child keeps its relative place and proportion. With old (0,0,100,50) and new
            ' (10,10,200,100), sx=sy=2, so a child at (50,25,10,10) becomes (110,60,20,20). A zero
            ' old width or height leaves that scale at 1.
            Dim sx As Single = 1, sy As Single = 1
            If old.Width > 0 Then sx = value.Width / old.Width
            If old.Height > 0 Then sy = value.Height / old.Height
            For Each o As GoObject In CopyArray()
                Dim b As RectangleF = o.Bounds
                o.Bounds = New RectangleF(value.X + (b.X - old.X) * sx, value.Y + (b.Y - old.Y) * sy, b.Width * sx, b.Height * sy)
            Next
        End Sub

        Public Property AutoRescales() As Boolean
            Get
                Return (InternalFlags And flagAutoRescales) <> 0
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    InternalFlags = InternalFlags Or flagAutoRescales
                Else
                    InternalFlags = InternalFlags And Not flagAutoRescales
                End If
            End Set
        End Property

        Public Property PickableBackground() As Boolean
            Get
                Return myPickableBackground
            End Get
            Set(ByVal value As Boolean)
                myPickableBackground = value
            End Set
        End Property

        ''' <summary>While set, a child change is neither recorded nor acted on.</summary>
        Public Property SuspendsUpdates() As Boolean
            Get
                Return mySuspendsUpdates
            End Get
            Set(ByVal value As Boolean)
                mySuspendsUpdates = value
                ' Turning updates back on invalidates the bounds, so changes made while suspended
                ' are picked up on the next read.
                If Not value Then InvalidBounds = True
            End Set
        End Property

#End Region

#Region " Change, copy, paint, pick "

        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            Select Case e.SubHint
                ' Undoing an insert removes the child; redoing it inserts at the recorded index.
                ' Removal is the mirror case, using the old index. Both paths record their changes
                ' again through InsertAt and Remove.
                Case InsertedObject
                    Dim child As GoObject = CType(e.NewValue, GoObject)
                    If undo Then
                        Remove(child)
                    Else
                        InsertAt(e.NewInt, child)
                    End If
                Case RemovedObject
                    Dim child As GoObject = CType(e.OldValue, GoObject)
                    If undo Then
                        InsertAt(e.OldInt, child)
                    Else
                        Remove(child)
                    End If
                Case Else
                    MyBase.ChangeValue(e, undo)
            End Select
        End Sub

        Public Overrides Function CopyObject(ByVal env As GoCopyDictionary) As GoObject
            ' If env already holds a copy of this group, that copy is returned, so an object
            ' reached twice is copied only once.
            Dim done As GoObject = TryCast(env(Me), GoObject)
            If done IsNot Nothing Then Return done
            Dim g As GoGroup = CType(MyBase.CopyObject(env), GoGroup)
            ' The copy gets a new, empty child list and a zero change count before CopyChildren
            ' fills it.
            g.myObjects = New ArrayList()
            g.myChanges = 0
            CopyChildren(g, env)
            Return g
        End Function

        Protected Overridable Sub CopyChildren(ByVal newgroup As GoGroup, ByVal env As GoCopyDictionary)
            Dim init As Boolean = newgroup.Initializing
            ' While Initializing is set, layout is skipped. Copies are added straight to the list,
            ' so InsertAt's checks, Detach and change records are bypassed too. The caller's
            ' previous Initializing value is restored afterwards.
            newgroup.Initializing = True
            For Each o As GoObject In myObjects
                Dim c As GoObject = o.CopyObject(env)
                ' A child whose CopyObject returns Nothing is left out of the copy.
                If c IsNot Nothing Then
                    newgroup.myObjects.Add(c)
                    c.SetParent(newgroup)
                End If
            Next
            newgroup.Initializing = init
        End Sub

        Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
            ' Children paint from first to last, so later children appear on top. Looping over a
            ' snapshot array means the loop still works if painting changes the list.
            For Each o As GoObject In myObjects.ToArray()
                If o.Visible Then o.Paint(g, view)
            Next
        End Sub

        Public Overrides Function ExpandPaintBounds(ByVal rect As RectangleF, ByVal view As GoView) As RectangleF
            For Each o As GoObject In myObjects
                ' The result only grows: each visible child's own paint bounds, such as shadows,
                ' are joined into rect.
                If o.Visible Then rect = RectangleF.Union(rect, o.ExpandPaintBounds(o.Bounds, view))
            Next
            Return rect
        End Function

        Public Overrides Function ContainsPoint(ByVal p As PointF) As Boolean
            ' With PickableBackground set, the base class test is used. Otherwise only visible
            ' children can be hit, so gaps between them are not part of the group.
            If PickableBackground Then Return MyBase.ContainsPoint(p)
            For Each o As GoObject In myObjects
                If o.Visible AndAlso o.ContainsPoint(p) Then Return True
            Next
            Return False
        End Function

        ''' <summary>The topmost visible child at p (searching into nested groups), or Nothing.</summary>
        Public Overridable Function PickObject(ByVal p As PointF, ByVal selectableOnly As Boolean) As GoObject
            ' The search runs from the last child, which is painted on top, toward the first, so
            ' the topmost hit wins.
            For i As Integer = myObjects.Count - 1 To 0 Step -1
                Dim o As GoObject = CType(myObjects(i), GoObject)
                If Not o.Visible OrElse Not o.ContainsPoint(p) Then Continue For
                Dim g As GoGroup = TryCast(o, GoGroup)
                If g IsNot Nothing Then
                    Dim inner As GoObject = g.PickObject(p, selectableOnly)
                    ' A hit inside a nested group returns its deepest pickable child. If none is
                    ' found there, the nested group itself may be returned by the next check.
                    If inner IsNot Nothing Then Return inner
                End If
                ' When selectableOnly is set, a hit child that cannot be selected is passed over,
                ' and the search continues to the children beneath it.
                If Not selectableOnly OrElse o.CanSelect() Then Return o
            Next
            Return Nothing
        End Function

#End Region

        Private myObjects As New ArrayList()
        Friend myChanges As Integer
        ''' <summary>
        ''' The flag is not serialized, so a deserialized group starts with myLayingOut False and
        ''' layout is allowed.
        ''' </summary>
        <NonSerialized()> _
        Private myLayingOut As Boolean
        Private myRescaleTo As RectangleF
        Private myPickableBackground As Boolean
        Private mySuspendsUpdates As Boolean
    End Class

End Namespace

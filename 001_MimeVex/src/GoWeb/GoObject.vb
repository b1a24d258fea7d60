Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GoWeb

    ''' <summary>
    ''' The base of every diagram object: geometry, containment, flags, the change and undo
    ''' protocol, painting and the hooks the view calls.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class GoObject

#Region " Constants "
        ''' <summary>
        ''' The spot codes are distinct bits, apart from NoSpot, which is zero. SpotOfRect and
        ''' DoResize match them one value at a time, so a spot is never read as a combination of
        ''' bits. Any code that is not listed, NoSpot included, counts as the center in SpotOfRect
        ''' and leaves DoResize doing nothing.
        ''' </summary>
        Public Const NoSpot As Integer = 0
        Public Const Middle As Integer = 1
        Public Const TopLeft As Integer = 2
        Public Const TopRight As Integer = 4
        Public Const BottomRight As Integer = 8
        Public Const BottomLeft As Integer = 16
        Public Const TopCenter As Integer = 32
        Public Const MiddleRight As Integer = 64
        Public Const BottomCenter As Integer = 128
        Public Const MiddleLeft As Integer = 256

        ''' <summary>
        ''' These are the subhints passed to Changed and matched again in ChangeValue. ChangeValue
        ''' handles only the bounds hint and the flag hints. RepaintAll, ChangedZOrder,
        ''' InsertedObject and RemovedObject have no case there, so they reach the document but are
        ''' ignored by this class when a change is applied again.
        ''' </summary>
        Public Const RepaintAll As Integer = 1000
        Public Const ChangedBounds As Integer = 1001
        Public Const ChangedVisible As Integer = 1003
        Public Const ChangedSelectable As Integer = 1004
        Public Const ChangedMovable As Integer = 1005
        Public Const ChangedCopyable As Integer = 1006
        Public Const ChangedResizable As Integer = 1007
        Public Const ChangedReshapable As Integer = 1008
        Public Const ChangedDeletable As Integer = 1009
        Public Const ChangedEditable As Integer = 1010
        Public Const ChangedResizesRealtime As Integer = 1012
        Public Const ChangedShadowed As Integer = 1013
        Public Const ChangedPrintable As Integer = 1014
        Public Const ChangedZOrder As Integer = 1015
        ''' <summary>A child was added to a group; newI is its index, newVal the child.</summary>
        Public Const InsertedObject As Integer = 1051
        ''' <summary>A child was removed from a group; oldI is its index, oldVal the child.</summary>
        Public Const RemovedObject As Integer = 1052

        ''' <summary>
        ''' These bits live in myFlags. Each public flag property owns exactly one bit.
        ''' InvalidBounds, Initializing and SkipsUndoManager write their bits directly, so toggling
        ''' them never reaches Changed and no change record is made.
        ''' </summary>
        Private Const flagVisible As Integer = &H1
        Private Const flagSelectable As Integer = &H2
        Private Const flagMovable As Integer = &H4
        Private Const flagCopyable As Integer = &H8
        Private Const flagResizable As Integer = &H10
        Private Const flagReshapable As Integer = &H20
        Private Const flagDeletable As Integer = &H40
        Private Const flagEditable As Integer = &H80
        Private Const flagResizesRealtime As Integer = &H100
        Private Const flagShadowed As Integer = &H200
        Private Const flagPrintable As Integer = &H400
        Private Const flagInvalidBounds As Integer = &H800
        Private Const flagInitializing As Integer = &H1000
        Private Const flagSkipsUndoManager As Integer = &H2000
#End Region

        ''' <summary>
        ''' Nothing is set here; the starting state comes from the field initializers at the end of
        ''' the class.
        ''' </summary>
        Public Sub New()
        End Sub

#Region " Geometry "

        ''' <summary>
        ''' A read of Bounds may recompute the value when InvalidBounds is set. That means any
        ''' member that reads Bounds (Position, Left, Width, the spot methods) can trigger
        ''' ComputeBounds and its notifications.
        ''' </summary>
        Public Overridable Property Bounds() As RectangleF
            Get
                If InvalidBounds Then
                    ' The flag is cleared before ComputeBounds runs. If ComputeBounds reads Bounds
                    ' itself, it gets the stored value instead of recursing without end.
                    myFlags = myFlags And Not flagInvalidBounds
                    Dim r As RectangleF = ComputeBounds()
                    ' A recomputed rectangle that equals the stored one sends no notice at all.
                    ' Also, the lazy path never calls Changed, so the document records nothing for
                    ' it.
                    If r <> myBounds Then
                        Dim old As RectangleF = myBounds
                        myBounds = r
                        ' bounds that follow the object's own data are no request to move it:
                        ' only the parent and the observers hear of them
                        NotifyBoundsChanged(old)
                    End If
                End If
                Return myBounds
            End Get
            Set(ByVal value As RectangleF)
                Dim old As RectangleF = myBounds
                ' Negative sizes are clamped before the comparison. For example, setting (5, 5,
                ' -3, 4) stores (5, 5, 0, 4), and it counts as no change when the bounds were
                ' already (5, 5, 0, 4).
                If value.Width < 0 Then value.Width = 0
                If value.Height < 0 Then value.Height = 0
                ' Assigning the current rectangle does nothing: there is no record, no parent
                ' notice and no observer call.
                If old <> value Then
                    myBounds = value
                    ' The order matters. Changed records the edit for undo and tells observers of
                    ' every hint except bounds. OnBoundsChanged then tells the parent and the
                    ' observers, so each observer hears of a bounds change once, through the
                    ' notify path.
                    Changed(ChangedBounds, 0, Nothing, old, 0, Nothing, value)
                    OnBoundsChanged(old)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Called when a read of Bounds finds InvalidBounds set; the default keeps the bounds.
        ''' </summary>
        Protected Overridable Function ComputeBounds() As RectangleF
            ' The default returns the stored rectangle unchanged, so setting InvalidBounds on a
            ' plain object only clears the flag on the next read.
            Return myBounds
        End Function

        ''' <summary>
        ''' After the bounds change: the parent group is told, so it can lay out again.
        ''' </summary>
        Protected Overridable Sub OnBoundsChanged(ByVal old As RectangleF)
            ' An override that does not call this base method stops the parent group and all
            ' observers from hearing about bounds changes.
            NotifyBoundsChanged(old)
        End Sub

        Private Sub NotifyBoundsChanged(ByVal old As RectangleF)
            ' The parent is notified before the observers, and it is given the old rectangle so it
            ' can compare it with the child's new Bounds.
            Dim p As GoGroup = Parent
            If p IsNot Nothing Then p.OnChildBoundsChanged(Me, old)
            If myObservers IsNot Nothing Then
                ' The loop runs over an array taken from the list, so an observer may add
                ' observers while it is being notified without breaking the ArrayList enumeration.
                For Each obs As GoObject In myObservers.ToArray()
                    ' The new rectangle is read from the field, not from Bounds, so this call
                    ' never starts another recompute.
                    obs.OnObservedChanged(Me, ChangedBounds, 0, Nothing, old, 0, Nothing, myBounds)
                Next
            End If
        End Sub

        ''' <summary>Called on an observer when an object it observes changes.</summary>
        Protected Overridable Sub OnObservedChanged(ByVal observed As GoObject, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As RectangleF)
        End Sub

        Public Property InvalidBounds() As Boolean
            Get
                Return (myFlags And flagInvalidBounds) <> 0
            End Get
            Set(ByVal value As Boolean)
                ' Setting the flag recurses upward through each parent's own setter, so every
                ' enclosing group is also marked. Clearing it touches only this object.
                If value Then
                    myFlags = myFlags Or flagInvalidBounds
                    ' a group's bounds are the union of its children's
                    If myParent IsNot Nothing Then myParent.InvalidBounds = True
                Else
                    myFlags = myFlags And Not flagInvalidBounds
                End If
            End Set
        End Property

        ''' <summary>
        ''' DoMove goes through Location, so a subclass that overrides Location changes what a drag
        ''' moves. Position always means the top-left corner of Bounds.
        ''' </summary>
        Public Overridable Property Location() As PointF
            Get
                Return Position
            End Get
            Set(ByVal value As PointF)
                Position = value
            End Set
        End Property

        Public Property Position() As PointF
            Get
                Dim r As RectangleF = Bounds
                Return New PointF(r.X, r.Y)
            End Get
            Set(ByVal value As PointF)
                ' The size is kept and only the corner moves, so the whole object shifts.
                Dim r As RectangleF = Bounds
                Bounds = New RectangleF(value.X, value.Y, r.Width, r.Height)
            End Set
        End Property

        Public Property Center() As PointF
            Get
                Return GetSpotLocation(Middle)
            End Get
            Set(ByVal value As PointF)
                ' Middle is the center of Bounds in SpotOfRect. A subclass that overrides
                ' GetSpotLocation can give Center a different meaning.
                SetSpotLocation(Middle, value)
            End Set
        End Property

        Public Property Left() As Single
            Get
                Return Bounds.X
            End Get
            Set(ByVal value As Single)
                Dim r As RectangleF = Bounds
                Bounds = New RectangleF(value, r.Y, r.Width, r.Height)
            End Set
        End Property

        Public Property Top() As Single
            Get
                Return Bounds.Y
            End Get
            Set(ByVal value As Single)
                Dim r As RectangleF = Bounds
                Bounds = New RectangleF(r.X, value, r.Width, r.Height)
            End Set
        End Property

        Public Property Right() As Single
            Get
                Dim r As RectangleF = Bounds
                Return r.X + r.Width
            End Get
            Set(ByVal value As Single)
                Dim r As RectangleF = Bounds
                ' The width is kept and the left edge is solved from the new right edge. For
                ' example, with bounds (10, 0, 30, h), setting Right to 100 gives X = 70.
                Bounds = New RectangleF(value - r.Width, r.Y, r.Width, r.Height)
            End Set
        End Property

        Public Property Bottom() As Single
            Get
                Dim r As RectangleF = Bounds
                Return r.Y + r.Height
            End Get
            Set(ByVal value As Single)
                Dim r As RectangleF = Bounds
                ' The height is kept and the object moves so that its bottom edge lands on the
                ' value. No resize happens.
                Bounds = New RectangleF(r.X, value - r.Height, r.Width, r.Height)
            End Set
        End Property

        Public Property Width() As Single
            Get
                Return Bounds.Width
            End Get
            Set(ByVal value As Single)
                ' The left edge stays fixed. A negative width is stored as zero by the Bounds
                ' setter.
                Dim r As RectangleF = Bounds
                Bounds = New RectangleF(r.X, r.Y, value, r.Height)
            End Set
        End Property

        Public Property Height() As Single
            Get
                Return Bounds.Height
            End Get
            Set(ByVal value As Single)
                Dim r As RectangleF = Bounds
                Bounds = New RectangleF(r.X, r.Y, r.Width, value)
            End Set
        End Property

        Public Property Size() As SizeF
            Get
                Return Bounds.Size
            End Get
            Set(ByVal value As SizeF)
                Dim r As RectangleF = Bounds
                Bounds = New RectangleF(r.X, r.Y, value.Width, value.Height)
            End Set
        End Property

        ''' <summary>The point of the bounds at a spot (Middle, TopLeft ... MiddleLeft).</summary>
        Public Overridable Function GetSpotLocation(ByVal spot As Integer) As PointF
            ' Reads Bounds, so an invalid bounds value is recomputed first.
            Return SpotOfRect(Bounds, spot)
        End Function

        Friend Shared Function SpotOfRect(ByVal r As RectangleF, ByVal spot As Integer) As PointF
            ' For example, r = (10, 20, 40, 60) gives TopCenter (30, 20), MiddleRight (50, 50) and
            ' BottomLeft (10, 80).
            Select Case spot
                Case TopLeft
                    Return New PointF(r.X, r.Y)
                Case TopRight
                    Return New PointF(r.Right, r.Y)
                Case BottomRight
                    Return New PointF(r.Right, r.Bottom)
                Case BottomLeft
                    Return New PointF(r.X, r.Bottom)
                Case TopCenter
                    Return New PointF(r.X + r.Width / 2, r.Y)
                Case MiddleRight
                    Return New PointF(r.Right, r.Y + r.Height / 2)
                Case BottomCenter
                    Return New PointF(r.X + r.Width / 2, r.Bottom)
                Case MiddleLeft
                    Return New PointF(r.X, r.Y + r.Height / 2)
                Case Else
                    ' This case takes Middle, NoSpot and every unknown code.
                    Return New PointF(r.X + r.Width / 2, r.Y + r.Height / 2)
            End Select
        End Function

        ''' <summary>Moves the object so that its spot lands on the point.</summary>
        Public Overridable Sub SetSpotLocation(ByVal spot As Integer, ByVal p As PointF)
            ' The current spot is read through the overridable GetSpotLocation, so a subclass's
            ' own spot positions are honoured. The object is then translated by the difference,
            ' and its size never changes.
            Dim cur As PointF = GetSpotLocation(spot)
            Dim r As RectangleF = Bounds
            ' For example, bounds (0, 0, 10, 10) with spot BottomRight moved to (50, 50): cur is
            ' (10, 10), so the new bounds are (40, 40, 10, 10).
            Bounds = New RectangleF(r.X + p.X - cur.X, r.Y + p.Y - cur.Y, r.Width, r.Height)
        End Sub

        ''' <summary>Moves the object so that its spot lands on the other object's spot.</summary>
        Public Sub SetSpotLocation(ByVal spot As Integer, ByVal obj As GoObject, ByVal otherSpot As Integer)
            ' When there is no other object, the call returns quietly and the object does not
            ' move.
            If obj Is Nothing Then Return
            SetSpotLocation(spot, obj.GetSpotLocation(otherSpot))
        End Sub

        Public Overridable Function ExpandPaintBounds(ByVal rect As RectangleF, ByVal view As GoView) As RectangleF
            If Shadowed Then
                Dim s As SizeF = GetShadowOffset(view)
                ' The rectangle is joined with a copy of itself shifted by the shadow offset. For
                ' example, (0, 0, 10, 10) with an offset of (5, 5) becomes (0, 0, 15, 15). A
                ' negative offset grows it to the left or upward instead.
                rect = RectangleF.Union(rect, New RectangleF(rect.X + s.Width, rect.Y + s.Height, rect.Width, rect.Height))
            End If
            Return rect
        End Function

        Public Overridable Function ContainsPoint(ByVal p As PointF) As Boolean
            Dim r As RectangleF = Bounds
            ' All four edges are inclusive. RectangleF.Contains leaves out the right and bottom
            ' edges, so the two can disagree on a point lying exactly on those edges.
            Return p.X >= r.X AndAlso p.X <= r.Right AndAlso p.Y >= r.Y AndAlso p.Y <= r.Bottom
        End Function

        Public Overridable Function ContainedByRectangle(ByVal r As RectangleF) As Boolean
            Dim b As RectangleF = Bounds
            ' Edges are inclusive here too, so bounds equal to r count as contained.
            Return b.X >= r.X AndAlso b.Y >= r.Y AndAlso b.Right <= r.Right AndAlso b.Bottom <= r.Bottom
        End Function

        Public Sub InvalidatePaintBounds()
            InvalidateViews()
        End Sub

        ''' <summary>
        ''' Views paint whole images on request, so there is nothing cached to throw away except the
        ''' view's handles.
        ''' </summary>
        Public Sub InvalidateViews()
            ' An object outside any layer, or in a layer without a view, causes no repaint.
            Dim v As GoView = View
            If v IsNot Nothing Then v.UpdateView()
        End Sub

#End Region

#Region " Containment "

        Public ReadOnly Property Parent() As GoGroup
            Get
                Return myParent
            End Get
        End Property

        Public ReadOnly Property Layer() As GoLayer
            Get
                ' Only the outermost group's layer field is consulted, so the layer field of a
                ' child inside a group plays no part in the result.
                Dim o As GoObject = Me
                While o.myParent IsNot Nothing
                    o = o.myParent
                End While
                Return o.myLayer
            End Get
        End Property

        Public ReadOnly Property Document() As GoDocument
            Get
                Dim l As GoLayer = Layer
                If l Is Nothing Then Return Nothing
                Return l.Document
            End Get
        End Property

        Public ReadOnly Property View() As GoView
            Get
                Dim l As GoLayer = Layer
                If l Is Nothing Then Return Nothing
                Return l.View
            End Get
        End Property

        Public ReadOnly Property IsTopLevel() As Boolean
            Get
                Return myParent Is Nothing
            End Get
        End Property

        ''' <summary>The outermost group holding this object, or the object itself.</summary>
        Public ReadOnly Property TopLevelObject() As GoObject
            Get
                Dim o As GoObject = Me
                While o.myParent IsNot Nothing
                    o = o.myParent
                End While
                Return o
            End Get
        End Property

        ''' <summary>True when this object is obj or lies inside it.</summary>
        Public Function IsChildOf(ByVal obj As GoObject) As Boolean
            Dim o As GoGroup = myParent
            While o IsNot Nothing
                If o Is obj Then Return True
                o = o.myParent
            End While
            Return False
        End Function

        ''' <summary>
        ''' Removes the object from its parent group, else from its layer. The ports it takes out of
        ''' its document clear their links, which leave the document with it.
        ''' </summary>
        Public Sub Remove()
            ' Links are cleared only while the object belongs to a document. An object in a layer
            ' without a document, or in none, is just detached.
            If Document IsNot Nothing Then ClearPortLinks(Me)
            Detach()
        End Sub

        Private Shared Sub ClearPortLinks(ByVal obj As GoObject)
            ' Any object that is a port clears its links, and groups are searched recursively, so
            ' a port nested at any depth inside the removed object is reached.
            If TypeOf obj Is IGoPort Then CType(obj, IGoPort).ClearLinks()
            If TypeOf obj Is GoGroup Then
                For Each child As GoObject In CType(obj, GoGroup).CopyArray()
                    ClearPortLinks(child)
                Next
            End If
        End Sub

        ''' <summary>Takes the object from its owner and leaves its links, as a move does.</summary>
        Friend Sub Detach()
            ' The parent group comes first. An object with neither a parent nor a layer is left as
            ' it is, with no error.
            If myParent IsNot Nothing Then
                myParent.Remove(Me)
            ElseIf myLayer IsNot Nothing Then
                myLayer.Remove(Me)
            End If
        End Sub

        Friend Sub SetParent(ByVal g As GoGroup)
            ' Only the field changes. There is no change record and no collection update, so the
            ' group or layer that calls this keeps its own child list in step.
            myParent = g
        End Sub

        Friend Sub SetLayer(ByVal l As GoLayer)
            myLayer = l
        End Sub

        Public ReadOnly Property Observers() As IEnumerable
            Get
                ' When there are no observers, an empty array is returned instead of Nothing, so
                ' callers can always use For Each. Otherwise they get a separate array and not the
                ' live list.
                If myObservers Is Nothing Then Return New GoObject() {}
                Return myObservers.ToArray()
            End Get
        End Property

        Public Sub AddObserver(ByVal obj As GoObject)
            ' Nothing and duplicates are ignored, so an observer is told of each change at most
            ' once. The list is created only when the first observer is added.
            If obj Is Nothing Then Return
            If myObservers Is Nothing Then myObservers = New ArrayList()
            If Not myObservers.Contains(obj) Then myObservers.Add(obj)
        End Sub

        Public Shared Function FindCommonParent(ByVal a As GoObject, ByVal b As GoObject) As GoObject
            If a Is Nothing OrElse b Is Nothing Then Return Nothing
            ' The walk starts with a itself and climbs its ancestors. The first one that is b, or
            ' that contains b, is returned. For example, with a and b both in group G, a fails,
            ' then G matches because b is a child of G. If a is b, a is returned. Objects with no
            ' shared group give Nothing.
            Dim p As GoObject = a
            While p IsNot Nothing
                If p Is b OrElse b.IsChildOf(p) Then Return p
                p = p.Parent
            End While
            Return Nothing
        End Function

#End Region

#Region " Flags "

        Private Function GetFlag(ByVal f As Integer) As Boolean
            Return (myFlags And f) <> 0
        End Function

        Private Sub SetFlag(ByVal f As Integer, ByVal value As Boolean, ByVal subhint As Integer)
            ' When the bit already has the requested value, nothing is written or recorded.
            Dim old As Boolean = GetFlag(f)
            If old <> value Then
                If value Then
                    myFlags = myFlags Or f
                Else
                    myFlags = myFlags And Not f
                End If
                ' The old and new Booleans go in the value slots, boxed, with NullRect in both
                ' rectangle slots. ChangeValue later reads them back with CBool.
                Changed(subhint, 0, old, NullRect, 0, value, NullRect)
            End If
        End Sub

        Public Property Visible() As Boolean
            Get
                Return GetFlag(flagVisible)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagVisible, value, ChangedVisible)
            End Set
        End Property

        Public Property Printable() As Boolean
            Get
                Return GetFlag(flagPrintable)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagPrintable, value, ChangedPrintable)
            End Set
        End Property

        Public Property Selectable() As Boolean
            Get
                Return GetFlag(flagSelectable)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagSelectable, value, ChangedSelectable)
            End Set
        End Property

        Public Property Editable() As Boolean
            Get
                Return GetFlag(flagEditable)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagEditable, value, ChangedEditable)
            End Set
        End Property

        Public Property Movable() As Boolean
            Get
                Return GetFlag(flagMovable)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagMovable, value, ChangedMovable)
            End Set
        End Property

        Public Property Copyable() As Boolean
            Get
                Return GetFlag(flagCopyable)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagCopyable, value, ChangedCopyable)
            End Set
        End Property

        Public Property Deletable() As Boolean
            Get
                Return GetFlag(flagDeletable)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagDeletable, value, ChangedDeletable)
            End Set
        End Property

        Public Overridable Property Resizable() As Boolean
            Get
                Return GetFlag(flagResizable)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagResizable, value, ChangedResizable)
            End Set
        End Property

        Public Overridable Property Reshapable() As Boolean
            Get
                Return GetFlag(flagReshapable)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagReshapable, value, ChangedReshapable)
            End Set
        End Property

        Public Overridable Property ResizesRealtime() As Boolean
            Get
                Return GetFlag(flagResizesRealtime)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagResizesRealtime, value, ChangedResizesRealtime)
            End Set
        End Property

        Public Overridable Property Shadowed() As Boolean
            Get
                Return GetFlag(flagShadowed)
            End Get
            Set(ByVal value As Boolean)
                SetFlag(flagShadowed, value, ChangedShadowed)
            End Set
        End Property

        ''' <summary>While set, property setters neither lay out nor feed back.</summary>
        Public Property Initializing() As Boolean
            Get
                Return GetFlag(flagInitializing)
            End Get
            Set(ByVal value As Boolean)
                ' This is a plain bit write without Changed, so undo does not track switching
                ' Initializing on or off.
                If value Then
                    myFlags = myFlags Or flagInitializing
                Else
                    myFlags = myFlags And Not flagInitializing
                End If
            End Set
        End Property

        ''' <summary>When set, the undo manager records none of this object's changes.</summary>
        Public Property SkipsUndoManager() As Boolean
            Get
                Return GetFlag(flagSkipsUndoManager)
            End Get
            Set(ByVal value As Boolean)
                ' Like Initializing, this bit changes without any change record.
                If value Then
                    myFlags = myFlags Or flagSkipsUndoManager
                Else
                    myFlags = myFlags And Not flagSkipsUndoManager
                End If
            End Set
        End Property

        Protected Property InternalFlags() As Integer
            Get
                ' This integer is separate from myFlags for subclasses to use. No flag setter here
                ' reads it or reports it.
                Return myInternalFlags
            End Get
            Set(ByVal value As Integer)
                myInternalFlags = value
            End Set
        End Property

        Private Function Abilities() As IGoLayerAbilities
            Dim l As GoLayer = Layer
            ' Nothing here means there is no layer, and each Can method then treats it as allowing
            ' the action.
            If l Is Nothing Then Return Nothing
            Return l.Abilities
        End Function

        Public Function CanView() As Boolean
            ' Visibility is checked up the whole group chain: a hidden ancestor hides every child.
            ' Only the outermost object asks its layer, and an object with no layer can be viewed
            ' whenever it and its ancestors are visible.
            If Not Visible Then Return False
            If myParent IsNot Nothing Then Return myParent.CanView()
            Return myLayer Is Nothing OrElse myLayer.CanViewObjects()
        End Function

        Public Function CanSelect() As Boolean
            ' Unlike CanMove, CanCopy and CanDelete, selection does not ask the parent group. A
            ' child can be selectable while its group is not.
            If Not Selectable Then Return False
            Dim a As IGoLayerAbilities = Abilities()
            Return a Is Nothing OrElse a.CanSelectObjects()
        End Function

        Public Function CanMove() As Boolean
            If Not Movable Then Return False
            ' The parent's CanMove recurses in turn, so every ancestor must be movable, and the
            ' layer abilities are asked again at each level.
            If myParent IsNot Nothing AndAlso Not myParent.CanMove() Then Return False
            Dim a As IGoLayerAbilities = Abilities()
            Return a Is Nothing OrElse a.CanMoveObjects()
        End Function

        Public Function CanCopy() As Boolean
            If Not Copyable Then Return False
            If myParent IsNot Nothing AndAlso Not myParent.CanCopy() Then Return False
            Dim a As IGoLayerAbilities = Abilities()
            Return a Is Nothing OrElse a.CanCopyObjects()
        End Function

        Public Function CanDelete() As Boolean
            If Not Deletable Then Return False
            If myParent IsNot Nothing AndAlso Not myParent.CanDelete() Then Return False
            Dim a As IGoLayerAbilities = Abilities()
            Return a Is Nothing OrElse a.CanDeleteObjects()
        End Function

        Public Function CanResize() As Boolean
            ' Resizing, reshaping and editing depend only on the object's own flag and its layer,
            ' never on the enclosing groups.
            If Not Resizable Then Return False
            Dim a As IGoLayerAbilities = Abilities()
            Return a Is Nothing OrElse a.CanResizeObjects()
        End Function

        Public Function CanReshape() As Boolean
            If Not Reshapable Then Return False
            Dim a As IGoLayerAbilities = Abilities()
            Return a Is Nothing OrElse a.CanReshapeObjects()
        End Function

        Public Function CanEdit() As Boolean
            If Not Editable Then Return False
            Dim a As IGoLayerAbilities = Abilities()
            Return a Is Nothing OrElse a.CanEditObjects()
        End Function

#End Region

#Region " Change protocol "

        ''' <summary>
        ''' Reports a change of this object: the document records it (hint 901) so that it can be
        ''' undone, and observers hear of it.
        ''' </summary>
        Public Overridable Sub Changed(ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As RectangleF)
            ' Only the immediate parent's SuspendsUpdates is checked. While it is set, the change
            ' is neither recorded nor sent to observers, but the property itself has already been
            ' changed.
            If myParent IsNot Nothing AndAlso myParent.SuspendsUpdates Then Return
            Dim l As GoLayer = Layer
            If l IsNot Nothing Then
                Dim doc As GoDocument = l.Document
                If doc IsNot Nothing Then
                    ' The document receives the object, the subhint and both old and new values,
                    ' which is everything ChangeValue later needs to apply either side.
                    doc.RaiseChanged(901, subhint, Me, oldI, oldVal, oldRect, newI, newVal, newRect)
                End If
            End If
            ' Bounds changes are left out here because NotifyBoundsChanged tells the observers
            ' already. Without this test they would hear each move twice.
            If myObservers IsNot Nothing AndAlso subhint <> ChangedBounds Then
                For Each obs As GoObject In myObservers.ToArray()
                    obs.OnObservedChanged(Me, subhint, oldI, oldVal, oldRect, newI, newVal, newRect)
                Next
            End If
        End Sub

        ''' <summary>Sets the recorded old (undo) or new value of one of GoObject's own properties.</summary>
        Public Overridable Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            ' Each value is applied through the public setter, so values equal to the current ones
            ' raise nothing. A value that differs raises Changed again in the normal way.
            ' Subclasses that add their own hints override this method and pass GoObject's hints
            ' on to it.
            Select Case e.SubHint
                Case ChangedBounds
                    ' The undo argument decides whether GetRect returns the old or the new
                    ' recorded rectangle.
                    Bounds = e.GetRect(undo)
                Case ChangedVisible
                    Visible = CBool(e.GetValue(undo))
                Case ChangedSelectable
                    Selectable = CBool(e.GetValue(undo))
                Case ChangedMovable
                    Movable = CBool(e.GetValue(undo))
                Case ChangedCopyable
                    Copyable = CBool(e.GetValue(undo))
                Case ChangedResizable
                    Resizable = CBool(e.GetValue(undo))
                Case ChangedReshapable
                    Reshapable = CBool(e.GetValue(undo))
                Case ChangedDeletable
                    Deletable = CBool(e.GetValue(undo))
                Case ChangedEditable
                    Editable = CBool(e.GetValue(undo))
                Case ChangedResizesRealtime
                    ResizesRealtime = CBool(e.GetValue(undo))
                Case ChangedShadowed
                    Shadowed = CBool(e.GetValue(undo))
                Case ChangedPrintable
                    Printable = CBool(e.GetValue(undo))
            End Select
        End Sub

        Public Shared ReadOnly Property NullRect() As RectangleF
            Get
                ' A new zero rectangle is built on every read. It fills the rectangle slots of a
                ' change that carries none.
                Return New RectangleF(0, 0, 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' These overloads pack a number, a size or a point into the rectangle slots of Changed.
        ''' For example, MakeRect(3.5) gives (3.5, 0, 0, 0), and the value is read back from X.
        ''' </summary>
        Public Shared Function MakeRect(ByVal v As Single) As RectangleF
            Return New RectangleF(v, 0, 0, 0)
        End Function

        Public Shared Function MakeRect(ByVal s As SizeF) As RectangleF
            Return New RectangleF(0, 0, s.Width, s.Height)
        End Function

        Public Shared Function MakeRect(ByVal p As PointF) As RectangleF
            Return New RectangleF(p.X, p.Y, 0, 0)
        End Function

        Public Shared Sub InflateRect(ByRef r As RectangleF, ByVal w As Single, ByVal h As Single)
            ' Each side moves out by w or h. For example, (10, 10, 20, 20) inflated by 2 and 3
            ' becomes (8, 7, 24, 26). Negative amounts shrink the rectangle, and nothing stops the
            ' size from going below zero.
            r.X -= w
            r.Width += w * 2
            r.Y -= h
            r.Height += h * 2
        End Sub

        Public Shared Sub Trace(ByVal msg As String)
            ' This writes to the standard System.Diagnostics trace listeners.
            System.Diagnostics.Trace.WriteLine(msg)
        End Sub

#End Region

#Region " Copying "

        ''' <summary>
        ''' Makes a copy that belongs to no group or layer; env maps each original to its copy.
        ''' </summary>
        Public Overridable Function CopyObject(ByVal env As GoCopyDictionary) As GoObject
            ' When env already maps this object to a GoObject, that copy is returned. Objects that
            ' several others refer to are therefore copied only once in a copying pass.
            Dim done As GoObject = TryCast(env(Me), GoObject)
            If done IsNot Nothing Then Return done
            ' MemberwiseClone is a shallow copy. The bounds and the flag integers are copied by
            ' value, but every reference field a subclass adds is shared with the original until
            ' that subclass replaces it.
            Dim c As GoObject = CType(Me.MemberwiseClone(), GoObject)
            ' The copy is registered before the owner fields are cleared, so a recursive copy that
            ' reaches this object again during a subclass override finds this copy.
            env(Me) = c
            ' The copy starts without a group, a layer or observers. The caller must add it
            ' somewhere before it has a layer, document or view.
            c.myParent = Nothing
            c.myLayer = Nothing
            c.myObservers = Nothing
            Return c
        End Function

#End Region

#Region " Painting "

        ''' <summary>
        ''' The base object draws nothing; every visible kind overrides this.
        ''' </summary>
        Public Overridable Sub Paint(ByVal g As Graphics, ByVal view As GoView)
        End Sub

        Public Overridable Function GetShadowOffset(ByVal view As GoView) As SizeF
            ' Without a view, the shadow offset defaults to 5 units right and 5 down.
            If view Is Nothing Then Return New SizeF(5, 5)
            Return view.ShadowOffset
        End Function

        Public Overridable Function GetShadowBrush(ByVal view As GoView) As Brush
            ' Without a view, a new gray brush with alpha 127 (about half transparent) is built on
            ' every call.
            If view Is Nothing Then Return New SolidBrush(Color.FromArgb(127, Color.Gray))
            Return view.GetShadowBrush(Me)
        End Function

        Public Overridable Function GetShadowPen(ByVal view As GoView, ByVal width As Single) As Pen
            If view IsNot Nothing Then Return view.GetShadowPen(Me, width)
            ' Without a view, a new pen of the requested width is built with the same
            ' half-transparent gray.
            Return New Pen(Color.FromArgb(127, Color.Gray), width)
        End Function

#End Region

#Region " Selection and gestures "

        ''' <summary>The object that shows the selection handles; a part can delegate to its node.</summary>
        Public Overridable ReadOnly Property SelectionObject() As GoObject
            Get
                ' By default the object shows its own handles.
                Return Me
            End Get
        End Property

        Public Overridable Sub AddSelectionHandles(ByVal sel As GoSelection, ByVal selectedObj As GoObject)
            ' Any handles this object already has are removed first, so calling this again
            ' rebuilds them from the current Bounds instead of stacking them.
            RemoveSelectionHandles(sel)
            Dim r As RectangleF = Bounds
            If CanResize() Then
                ' Eight resize handles go on the four corners and the four edge midpoints, each
                ' tagged with its spot so that DoResize knows which edges it moves.
                For Each spot As Integer In New Integer() {TopLeft, TopRight, BottomRight, BottomLeft, TopCenter, MiddleRight, BottomCenter, MiddleLeft}
                    sel.CreateResizeHandle(Me, selectedObj, SpotOfRect(r, spot), spot, True)
                Next
            Else
                ' An object that cannot be resized gets a single bounding handle instead.
                sel.CreateBoundingHandle(Me, selectedObj)
            End If
        End Sub

        Public Overridable Sub RemoveSelectionHandles(ByVal sel As GoSelection)
            sel.RemoveHandles(Me)
        End Sub

        Public Overridable Sub DoMove(ByVal view As GoView, ByVal origLoc As PointF, ByVal newLoc As PointF)
            ' The original location and the view are not used. The move goes through Location, so
            ' overrides of Location decide what moves.
            Location = newLoc
        End Sub

        ''' <summary>
        ''' Resizes by dragging handle whichHandle (a spot) to newPoint, within min and max.
        ''' </summary>
        Public Overridable Sub DoResize(ByVal view As GoView, ByVal origRect As RectangleF, ByVal newPoint As PointF, ByVal whichHandle As Integer, ByVal evttype As GoInputState, ByVal min As SizeF, ByVal max As SizeF)
            ' Cancelling puts back the rectangle the drag started from, whatever the current
            ' bounds are.
            If evttype = GoInputState.Cancel Then
                Bounds = origRect
                Return
            End If
            ' The resize works on edges. Each handle replaces only the edges it controls, and the
            ' opposite edges stay where origRect had them.
            Dim x1 As Single = origRect.X, y1 As Single = origRect.Y, x2 As Single = origRect.Right, y2 As Single = origRect.Bottom
            Select Case whichHandle
                Case TopLeft
                    x1 = newPoint.X : y1 = newPoint.Y
                Case TopRight
                    x2 = newPoint.X : y1 = newPoint.Y
                Case BottomRight
                    x2 = newPoint.X : y2 = newPoint.Y
                Case BottomLeft
                    x1 = newPoint.X : y2 = newPoint.Y
                Case TopCenter
                    y1 = newPoint.Y
                Case MiddleRight
                    x2 = newPoint.X
                Case BottomCenter
                    y2 = newPoint.Y
                Case MiddleLeft
                    x1 = newPoint.X
                Case Else
                    ' Middle, NoSpot and unknown codes leave the bounds untouched.
                    Return
            End Select
            ' The size is first capped by max and then raised to min, so min wins when the two
            ' conflict. Dragging an edge past the opposite edge gives a negative span, which
            ' becomes min, so the rectangle never flips.
            Dim w As Single = Math.Max(min.Width, Math.Min(max.Width, x2 - x1))
            Dim h As Single = Math.Max(min.Height, Math.Min(max.Height, y2 - y1))
            ' When the left or top edge moved, it is derived again from the fixed right or bottom
            ' edge, so clamping keeps the far edge in place. For example, origRect (0, 0, 100, 50)
            ' with TopLeft dragged to (90, 10) and min (20, 20): w = 20 and h = 40, so the result
            ' is (80, 10, 20, 40).
            If x1 <> origRect.X Then x1 = x2 - w
            If y1 <> origRect.Y Then y1 = y2 - h
            ' Finish and Continue always apply the new rectangle. Any other state applies it only
            ' when ResizesRealtime is set.
            If evttype = GoInputState.Finish OrElse ResizesRealtime OrElse evttype = GoInputState.Continue Then
                Bounds = New RectangleF(x1, y1, w, h)
            End If
        End Sub

        Public Overridable Function OnSingleClick(ByVal evt As GoInputEventArgs, ByVal view As GoView) As Boolean
            ' Each gesture hook here does nothing and returns False. Subclasses override only the
            ' ones they respond to.
            Return False
        End Function

        Public Overridable Function OnDoubleClick(ByVal evt As GoInputEventArgs, ByVal view As GoView) As Boolean
            Return False
        End Function

        Public Overridable Function OnContextClick(ByVal evt As GoInputEventArgs, ByVal view As GoView) As Boolean
            Return False
        End Function

        Public Overridable Function OnMouseOver(ByVal evt As GoInputEventArgs, ByVal view As GoView) As Boolean
            Return False
        End Function

        Public Overridable Function OnEnterLeave(ByVal from As GoObject, ByVal [to] As GoObject, ByVal view As GoView) As Boolean
            Return False
        End Function

        Public Overridable Function OnSelectionDropped(ByVal evt As GoObjectEventArgs, ByVal view As GoView) As Boolean
            Return False
        End Function

        Public Overridable Function OnSelectionDropReject(ByVal evt As GoObjectEventArgs, ByVal view As GoView) As Boolean
            Return False
        End Function

        ''' <summary>Starts in-place editing; objects without an editor do nothing.</summary>
        Public Overridable Sub DoBeginEdit(ByVal view As GoView)
        End Sub

        Public Overridable Sub OnGotSelection(ByVal sel As GoSelection)
        End Sub

        Public Overridable Sub OnLostSelection(ByVal sel As GoSelection)
        End Sub

        Public Overridable Function GetToolTip(ByVal view As GoView) As String
            ' The base object supplies no tooltip, cursor name, context menu or part info, and
            ' returns Nothing for each.
            Return Nothing
        End Function

        Public Overridable Function GetCursorName(ByVal view As GoView) As String
            Return Nothing
        End Function

        Public Overridable Function GetContextMenu(ByVal view As GoView) As GoContextMenu
            Return Nothing
        End Function

        Public Overridable Function GetPartInfo(ByVal view As GoView, ByVal renderer As IGoPartInfoRenderer) As GoPartInfo
            Return Nothing
        End Function

#End Region

#Region " Fields "
        ''' <summary>
        ''' A new object starts as a 10 by 10 square at the origin.
        ''' </summary>
        Private myBounds As RectangleF = New RectangleF(0, 0, 10, 10)
        ''' <summary>
        ''' By default every ability is on except Editable and Shadowed. InvalidBounds, Initializing
        ''' and SkipsUndoManager also start cleared.
        ''' </summary>
        Private myFlags As Integer = flagVisible Or flagSelectable Or flagMovable Or flagCopyable Or flagResizable Or flagReshapable Or flagDeletable Or flagPrintable Or flagResizesRealtime
        Private myInternalFlags As Integer
        ''' <summary>
        ''' An object is meant to be held either by a group through myParent or, at top level, by a
        ''' layer through myLayer. Layer and Detach both look at the parent first.
        ''' </summary>
        Private myParent As GoGroup
        Private myLayer As GoLayer
        ''' <summary>
        ''' This stays Nothing until AddObserver first runs, and CopyObject resets it so that a copy
        ''' inherits no observers.
        ''' </summary>
        Private myObservers As ArrayList
#End Region

    End Class

End Namespace

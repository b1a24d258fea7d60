Imports System.Drawing

Namespace GoWeb

    ''' <summary>
    ''' The selected objects of a view, with their handles in the view's default layer. Without a
    ''' view it is a plain collection.
    ''' </summary>
    <Serializable()> _
    Public Class GoSelection
        Inherits GoCollection

        ''' <summary>
        ''' The view may be Nothing. Add and Remove then only change membership and make no handles
        ''' or events, and CreateResizeHandle and CreateBoundingHandle return Nothing.
        ''' </summary>
        Public Sub New(ByVal view As GoView)
            MyBase.New()
            myView = view
        End Sub

        ''' <summary>
        ''' The view given to the constructor. No member shown here reassigns it.
        ''' </summary>
        Public ReadOnly Property View() As GoView
            Get
                Return myView
            End Get
        End Property

        ''' <summary>The first selected object.</summary>
        Public ReadOnly Property Primary() As GoObject
            Get
                Return First
            End Get
        End Property

        ''' <summary>
        ''' Nothing and objects already present are ignored. With a view, objects past
        ''' MaximumSelectionCount are dropped silently, with no event. Adding to the base collection
        ''' before AddHandles matters: the handle builders compare selectedObj with Primary, so the
        ''' first object added already counts as primary and gets the primary colour.
        ''' </summary>
        Public Overrides Sub Add(ByVal obj As GoObject)
            If obj Is Nothing OrElse Contains(obj) Then Return
            ' A MaximumSelectionCount of 0 or less keeps every Add out while a view is attached.
            If myView IsNot Nothing AndAlso Count >= myView.MaximumSelectionCount Then Return
            MyBase.Add(obj)
            If myView IsNot Nothing Then
                AddHandles(obj)
                obj.OnGotSelection(Me)
                myView.RaiseObjectGotSelection(obj)
            End If
        End Sub

        ''' <summary>
        ''' Membership goes first, then handles. Handles are taken down by the object's
        ''' SelectionObject, which is the same object AddHandles asked to create them. The object is
        ''' told before the view raises its event.
        ''' </summary>
        Public Overrides Sub Remove(ByVal obj As GoObject)
            If obj Is Nothing OrElse Not Contains(obj) Then Return
            MyBase.Remove(obj)
            If myView IsNot Nothing Then
                Dim so As GoObject = obj.SelectionObject
                If so IsNot Nothing Then so.RemoveSelectionHandles(Me)
                obj.OnLostSelection(Me)
                myView.RaiseObjectLostSelection(obj)
            End If
        End Sub

        ''' <summary>
        ''' Toggling Nothing ends in Add, which ignores it.
        ''' </summary>
        Public Sub Toggle(ByVal obj As GoObject)
            If Contains(obj) Then
                Remove(obj)
            Else
                Add(obj)
            End If
        End Sub

        ''' <summary>
        ''' obj ends up as the only member, and so Primary. If Add rejects it (Nothing, or a zero
        ''' maximum), the selection is left empty.
        ''' </summary>
        Public Sub [Select](ByVal obj As GoObject)
            Clear()
            Add(obj)
        End Sub

        ''' <summary>
        ''' Handles are skipped when there is no view or the view hides the selection. The
        ''' SelectionObject draws them and may be an object other than obj. A SelectionObject that
        ''' cannot be viewed gets none.
        ''' </summary>
        Friend Sub AddHandles(ByVal obj As GoObject)
            If myView Is Nothing OrElse myView.HidesSelection Then Return
            Dim so As GoObject = obj.SelectionObject
            If so IsNot Nothing AndAlso so.CanView() Then so.AddSelectionHandles(Me, obj)
        End Sub

        ''' <summary>A small square (or diamond) handle centred on loc.</summary>
        Public Overridable Function CreateResizeHandle(ByVal obj As GoObject, ByVal selectedObj As GoObject, ByVal loc As PointF, ByVal handleId As Integer, ByVal filled As Boolean) As IGoHandle
            ' The handle is sized by the view's ResizeHandleSize and centred on loc. For example,
            ' loc (100,50) with size 6x6 gives bounds (97,47,6,6). The outline is always black.
            ' The fill takes the primary or secondary selection colour only when filled is True.
            If myView Is Nothing Then Return Nothing
            Dim h As New GoHandle()
            Dim sz As SizeF = myView.ResizeHandleSize
            h.Bounds = New RectangleF(loc.X - sz.Width / 2, loc.Y - sz.Height / 2, sz.Width, sz.Height)
            h.HandleID = handleId
            h.SelectedObject = selectedObj
            Dim c As Color = If(selectedObj Is Primary, myView.PrimarySelectionColor, myView.SecondarySelectionColor)
            h.Pen = New Pen(Color.Black, myView.ResizeHandlePenWidth)
            If filled Then h.Brush = New SolidBrush(c) Else h.Brush = Nothing
            AddHandle(obj, h)
            Return h
        End Function

        ''' <summary>A rectangle around obj for objects that cannot be resized.</summary>
        Public Overridable Function CreateBoundingHandle(ByVal obj As GoObject, ByVal selectedObj As GoObject) As IGoHandle
            ' The handle is obj's bounds grown by the view's bounding pen width on each side. It
            ' is outlined in the selection colour and never filled, so it frames obj without
            ' hiding it.
            If myView Is Nothing Then Return Nothing
            Dim h As New GoHandle()
            Dim r As RectangleF = obj.Bounds
            Dim w As Single = myView.BoundingHandlePenWidth
            GoObject.InflateRect(r, w, w)
            h.Bounds = r
            h.SelectedObject = selectedObj
            Dim c As Color = If(selectedObj Is Primary, myView.PrimarySelectionColor, myView.SecondarySelectionColor)
            h.Pen = New Pen(c, w)
            h.Brush = Nothing
            AddHandle(obj, h)
            Return h
        End Function

        ''' <summary>
        ''' The handle is recorded under obj so RemoveHandles can find it, then placed in the view's
        ''' default layer so it is drawn. myView must be set, and both callers return before this
        ''' when it is not.
        ''' </summary>
        Private Sub AddHandle(ByVal obj As GoObject, ByVal h As GoHandle)
            If myHandles Is Nothing Then myHandles = New Hashtable()
            Dim list As ArrayList = CType(myHandles(obj), ArrayList)
            If list Is Nothing Then
                list = New ArrayList()
                myHandles(obj) = list
            End If
            list.Add(h)
            myView.Layers.Default.Add(h)
        End Sub

        ''' <summary>
        ''' Each handle recorded for obj is removed, then the entry is dropped. If nothing was
        ''' recorded for obj, nothing happens.
        ''' </summary>
        Public Sub RemoveHandles(ByVal obj As GoObject)
            If myHandles Is Nothing Then Return
            Dim list As ArrayList = CType(myHandles(obj), ArrayList)
            If list Is Nothing Then Return
            For Each h As GoHandle In list
                h.Remove()
            Next
            myHandles.Remove(obj)
        End Sub

        Private myView As GoView
        ''' <summary>
        ''' Maps an object to the ArrayList of GoHandles made for it. It stays Nothing until the
        ''' first handle is added.
        ''' </summary>
        Private myHandles As Hashtable
    End Class

End Namespace

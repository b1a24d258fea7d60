Imports System.Drawing

Namespace GoWeb
''' <summary>
''' Internal implementation detail of GoMultiTextNode.
''' </summary>
''' <remarks>
''' This class is not intended to be useful by itself; it is used in the definition of GoMultiTextNode.
''' </remarks>
<Serializable()> _
Friend NotInheritable Class GoMultiTextNodeListGroup
    Inherits GoListGroup

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
        ' Makes the group's background pickable, not only its items.
        PickableBackground = True
    End Sub

    ''' <summary>
    ''' Handle changes to the child list by updating the layout and the ports of the GoMultiTextNode.
    ''' </summary>
    ''' <param name="subhint">
    ''' Identify a sub-kind of change; example values include <see cref="GoObject.InsertedObject"/>,
    ''' <see cref="GoObject.RemovedObject"/>.
    ''' </param>
    ''' <param name="oldI">
    ''' This integer-valued parameter has a meaning that depends on the <paramref name="subhint"/> value.
    ''' </param>
    ''' <param name="oldVal">
    ''' This value has a meaning that depends on the <paramref name="subhint"/> value.
    ''' </param>
    ''' <param name="oldRect">
    ''' This rectangle value has a meaning that depends on the <paramref name="subhint"/> value.
    ''' </param>
    ''' <param name="newI">
    ''' This integer-valued parameter has a meaning that depends on the <paramref name="subhint"/> value.
    ''' </param>
    ''' <param name="newVal">
    ''' This value has a meaning that depends on the <paramref name="subhint"/> value.
    ''' </param>
    ''' <param name="newRect">
    ''' This rectangle value has a meaning that depends on the <paramref name="subhint"/> value.
    ''' </param>
    ''' <remarks>
    ''' This override handles the <see cref="GoObject.InsertedObject"/> change by laying out the parent,
    ''' and the <see cref="GoObject.RemovedObject"/> change by removing the ports of the removed item.
    ''' <seealso cref="GoObject.Changed"/>
    ''' </remarks>
    Public Overrides Sub Changed(ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As RectangleF)
        ' While updates are suspended, the change is neither recorded nor acted on.
        If SuspendsUpdates Then Return
        MyBase.Changed(subhint, oldI, oldVal, oldRect, newI, newVal, newRect)

        ' An insert lays out the parent node, not only this list.
        If subhint = GoObject.InsertedObject Then
            Dim g As GoGroup = Me.Parent
            If g IsNot Nothing Then
                g.LayoutChildren(Nothing)
            End If
        ElseIf subhint = GoObject.RemovedObject Then
            ' The node is given oldI, the removed item's position, and drops the ports that
            ' belonged to it.
            Dim node As GoMultiTextNode = TryCast(Me.Parent, GoMultiTextNode)
            If node IsNot Nothing Then
                node.RemoveOnlyPorts(oldI)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Lays out the item at the node's item width, if one is set.
    ''' </summary>
    ''' <param name="i">the index of the child.</param>
    ''' <param name="cell">the rectangle that is to hold the item</param>
    ''' <returns>the cell's top plus the height of the item.</returns>
    ''' <remarks>
    ''' <seealso cref="GoListGroup.LayoutItem"/>
    ''' </remarks>
    Public Overrides Function LayoutItem(ByVal i As Integer, ByVal cell As RectangleF) As Single
        ' if we don't know what the item width should be, then fall through and lay it out as
        ' if the items have different widths. otherwise lay it out as if all items have
        ' the same, specified width.
        Dim node As GoMultiTextNode = Me.MTN
        ' Without a parent node or a positive ItemWidth, the base alignment rules apply.
        If node Is Nothing OrElse node.ItemWidth <= 0 Then
            Return MyBase.LayoutItem(i, cell)
        End If

        Dim w As Single = node.ItemWidth
        Dim py As Single = cell.Y

        Dim obj As GoObject = Me.Item(i)
        If obj IsNot Nothing Then
            If obj.Visible Then
                ' Every visible item is resized to ItemWidth at the cell's left edge, so Alignment
                ' has no effect here.
                obj.Bounds = New RectangleF(cell.X, cell.Y, w, obj.Height)
                Return py + obj.Height
            Else
                obj.Position = New PointF(cell.X, cell.Y)
            End If
        End If
        Return py
    End Function

    ''' <summary>
    ''' Get a handle on the GoMultiTextNode.
    ''' </summary>
    ''' <value>Returns the parent GoMultiTextNode.</value>
    Public ReadOnly Property MTN() As GoMultiTextNode
        Get
            ' DirectCast throws when the parent is another type, and returns Nothing when there is
            ' no parent.
            Return DirectCast(Me.Parent, GoMultiTextNode)
        End Get
    End Property

    ''' <summary>
    ''' The items are always laid out vertically.
    ''' </summary>
    ''' <remarks>Setting this property has no effect.</remarks>
    Public Overrides Property Orientation() As Orientation
        Get
            ' Fixed at Vertical. The setter discards the value, so undoing an orientation change
            ' has nothing to restore.
            Return MimeVex.GoWeb.Orientation.Vertical
        End Get
        Set(ByVal value As Orientation)
        End Set
    End Property
End Class
End Namespace

Imports System.ComponentModel
Imports System.Globalization

Namespace GoWeb

    ''' <summary>
    ''' The contract of a collection of diagram objects: the document, a layer, a group's
    ''' children, a selection.
    ''' </summary>
    Public Interface IGoCollection
        Inherits IEnumerable
        ''' <summary>
        ''' Adds to the collection; GoLayer.Add ignores Nothing and leaves an object that is already
        ''' top-level in the layer where it is, rather than moving it to the top.
        ''' </summary>
        Sub Add(ByVal obj As GoObject)
        Sub Remove(ByVal obj As GoObject)
        Sub Clear()
        Function Contains(ByVal obj As GoObject) As Boolean
        ''' <summary>
        ''' Returns a separate array, so callers can add or remove members while walking the result.
        ''' </summary>
        Function CopyArray() As GoObject()
        ReadOnly Property Count() As Integer
        ''' <summary>
        ''' First and Last return Nothing when the collection is empty; in a GoLayer, First is the
        ''' bottom object and Last is the top one.
        ''' </summary>
        ReadOnly Property First() As GoObject
        ReadOnly Property Last() As GoObject
        ReadOnly Property IsEmpty() As Boolean
        ''' <summary>
        ''' Walks the members in reverse order; GoLayer yields them top to bottom, the opposite of
        ''' its ordinary enumerator.
        ''' </summary>
        ReadOnly Property Backwards() As IEnumerable
    End Interface

    ''' <summary>
    ''' Implemented by owners whose layers are kept in a GoLayerCollection; a collection is bound to
    ''' a view or a document through the matching init overload.
    ''' </summary>
    Public Interface IGoLayerCollectionContainer
        ReadOnly Property Layers() As GoLayerCollection
    End Interface

    ''' <summary>
    ''' What a layer asks its owner (a document or a view) before letting its objects be used.
    ''' </summary>
    Public Interface IGoLayerAbilities
        ''' <summary>
        ''' GoLayer.Abilities casts the layer's owner to this interface and returns Nothing when the
        ''' owner does not implement it.
        ''' </summary>
        Function CanSelectObjects() As Boolean
        Function CanMoveObjects() As Boolean
        Function CanCopyObjects() As Boolean
        Function CanResizeObjects() As Boolean
        Function CanReshapeObjects() As Boolean
        Function CanDeleteObjects() As Boolean
        Function CanInsertObjects() As Boolean
        Function CanLinkObjects() As Boolean
        Function CanEditObjects() As Boolean
    End Interface

    ''' <summary>
    ''' An edit that can be reversed and reapplied; CanUndo and CanRedo report which of Undo and
    ''' Redo applies, and PresentationName labels the edit.
    ''' </summary>
    Public Interface IGoUndoableEdit
        Function CanUndo() As Boolean
        Function CanRedo() As Boolean
        Sub Undo()
        Sub Redo()
        Sub Clear()
        ReadOnly Property PresentationName() As String
    End Interface

    ''' <summary>
    ''' GoObject gives the diagram object behind the part; the implementations in the node file
    ''' return the object itself.
    ''' </summary>
    Public Interface IGoGraphPart
        ReadOnly Property GoObject() As GoObject
        ''' <summary>
        ''' UserFlags and UserObject hold caller data.
        ''' </summary>
        Property UserFlags() As Integer
        Property UserObject() As Object
        Sub CommitPosition()
    End Interface

    ''' <summary>
    ''' GoNode builds every link and node list afresh on each read, from its ports' link lists, with
    ''' duplicates removed.
    ''' </summary>
    Public Interface IGoNode
        ReadOnly Property GoObject() As GoObject
        ReadOnly Property Ports() As IEnumerable
        ReadOnly Property Links() As IEnumerable
        ReadOnly Property SourceLinks() As IEnumerable
        ReadOnly Property DestinationLinks() As IEnumerable
        ReadOnly Property Nodes() As IEnumerable
        ReadOnly Property Sources() As IEnumerable
        ReadOnly Property Destinations() As IEnumerable
    End Interface

    ''' <summary>
    ''' GoPort keeps a single link list; SourceLinks are the links whose ToPort is this port, and
    ''' DestinationLinks are those whose FromPort is this port.
    ''' </summary>
    Public Interface IGoPort
        ReadOnly Property GoObject() As GoObject
        ReadOnly Property Node() As IGoNode
        ReadOnly Property Links() As IEnumerable
        ReadOnly Property SourceLinks() As IEnumerable
        ReadOnly Property DestinationLinks() As IEnumerable
        ReadOnly Property LinksCount() As Integer
        ReadOnly Property SourceLinksCount() As Integer
        ReadOnly Property DestinationLinksCount() As Integer
        ''' <summary>
        ''' GoLink's ToPort setter calls AddSourceLink and its FromPort setter calls
        ''' AddDestinationLink, so each port's list follows the link's ends.
        ''' </summary>
        Sub AddSourceLink(ByVal l As IGoLink)
        Sub AddDestinationLink(ByVal l As IGoLink)
        ''' <summary>
        ''' Called by a link's port setters when the link leaves this port; it does not disconnect
        ''' the link's other end.
        ''' </summary>
        Sub RemoveLink(ByVal l As IGoLink)
        Sub ClearLinks()
        Function ContainsLink(ByVal l As IGoLink) As Boolean
        Function CopyLinksArray() As IGoLink()
        Function CanLinkFrom() As Boolean
        Function CanLinkTo() As Boolean
        ''' <summary>
        ''' Asks whether a link may run from this port to the given port; GoPort requires a
        ''' non-Nothing target, CanLinkFrom here and CanLinkTo there.
        ''' </summary>
        Function IsValidLink(ByVal [to] As IGoPort) As Boolean
        ''' <summary>
        ''' The arguments mirror a change record: a subhint, then old and new values as an integer,
        ''' an object and a rectangle.
        ''' </summary>
        Sub OnLinkChanged(ByVal link As IGoLink, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As RectangleF)
    End Interface

    ''' <summary>
    ''' Implemented by GoLink and by GoLabeledLink, which forwards every member to its inner GoLink.
    ''' </summary>
    Public Interface IGoLink
        ReadOnly Property GoObject() As GoObject
        Property FromPort() As IGoPort
        Property ToPort() As IGoPort
        ReadOnly Property FromNode() As IGoNode
        ReadOnly Property ToNode() As IGoNode
        ''' <summary>
        ''' Returns Nothing when p is neither end of the link.
        ''' </summary>
        Function GetOtherPort(ByVal p As IGoPort) As IGoPort
        Function GetOtherNode(ByVal n As IGoNode) As IGoNode
        Sub Unlink()
        ''' <summary>
        ''' GoPort calls this after its bounds change, passing ChangedBounds with the old and new
        ''' bounds; GoLink reroutes only for that subhint.
        ''' </summary>
        Sub OnPortChanged(ByVal port As IGoPort, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As RectangleF)
    End Interface

    ''' <summary>
    ''' UpdateRoute recomputes a link's points from its current ports.
    ''' </summary>
    Public Interface IGoRoutable
        Sub UpdateRoute()
    End Interface

    Public Interface IGoLabeledNode
        ReadOnly Property Label() As GoText
    End Interface

    Public Interface IGoLabeledPart
        ReadOnly Property Text() As String
    End Interface

    ''' <summary>
    ''' GoNode starts PartID at -1.
    ''' </summary>
    Public Interface IGoIdentifiablePart
        Property PartID() As Integer
    End Interface

    ''' <summary>
    ''' A handle shown for a selected object; SelectedObject is the object it belongs to and
    ''' HandleID tells handles apart.
    ''' </summary>
    Public Interface IGoHandle
        ReadOnly Property GoObject() As GoObject
        ReadOnly Property HandleID() As Integer
        ReadOnly Property SelectedObject() As GoObject
    End Interface

    ''' <summary>
    ''' The OnAction callbacks take the view and the input event, except OnActionCancelled, which
    ''' takes only the view; ActionActivated and ActionEnabled are plain flags.
    ''' </summary>
    Public Interface IGoActionObject
        Sub OnAction(ByVal view As GoView, ByVal e As GoInputEventArgs)
        Sub OnActionActivated(ByVal view As GoView, ByVal e As GoInputEventArgs)
        Sub OnActionAdjusted(ByVal view As GoView, ByVal e As GoInputEventArgs)
        Sub OnActionCancelled(ByVal view As GoView)
        Property ActionActivated() As Boolean
        Property ActionEnabled() As Boolean
    End Interface

    ''' <summary>
    ''' A tool bound to View, with Start and Stop, a CanStart test and one handler for each mouse
    ''' and key input.
    ''' </summary>
    Public Interface IGoTool
        Sub Start()
        Sub [Stop]()
        Function CanStart() As Boolean
        Sub DoMouseDown()
        Sub DoMouseMove()
        Sub DoMouseUp()
        Sub DoMouseWheel()
        Sub DoKeyDown()
        Sub DoCancelMouse()
        Property View() As GoView
    End Interface

    ''' <summary>
    ''' Settings for what the renderer produces for View; each Boolean switches one kind of output
    ''' on or off.
    ''' </summary>
    Public Interface IGoPartInfoRenderer
        Property View() As GoView
        Property ContextMenus() As Boolean
        Property Cursors() As Boolean
        Property PartInfos() As Boolean
        Property PartInfosIfLabelNotEditable() As Boolean
        Property DefaultContextMenu() As GoContextMenu
    End Interface

    ''' <summary>
    ''' Handler signatures for the event argument types of the library; each passes the sender and a
    ''' typed argument.
    ''' </summary>
    Public Delegate Sub GoInputEventHandler(ByVal sender As Object, ByVal e As GoInputEventArgs)
    Public Delegate Sub GoObjectEventHandler(ByVal sender As Object, ByVal e As GoObjectEventArgs)
    Public Delegate Sub GoSelectionEventHandler(ByVal sender As Object, ByVal e As GoSelectionEventArgs)
    Public Delegate Sub GoChangedEventHandler(ByVal sender As Object, ByVal e As GoChangedEventArgs)
    Public Delegate Sub GoObjectEnterLeaveEventHandler(ByVal sender As Object, ByVal e As GoObjectEnterLeaveEventArgs)

    ''' <summary>
    ''' Copies the data of the triggering input event through the base constructor and adds the two
    ''' objects of an enter or leave transition.
    ''' </summary>
    <Serializable()> _
    Public Class GoObjectEnterLeaveEventArgs
        Inherits GoInputEventArgs

        Public Sub New(ByVal from As GoObject, ByVal [to] As GoObject, ByVal evt As GoInputEventArgs)
            MyBase.New(evt)
            myFrom = from
            myTo = [to]
        End Sub

        Public ReadOnly Property From() As GoObject
            Get
                Return myFrom
            End Get
        End Property

        Public ReadOnly Property [To]() As GoObject
            Get
                Return myTo
            End Get
        End Property

        Private myFrom As GoObject
        Private myTo As GoObject
    End Class

    ''' <summary>
    ''' Two values; the rest of the library decides what each one means.
    ''' </summary>
    Public Enum Orientation
        Horizontal = 0
        Vertical = 1
    End Enum

    ''' <summary>
    ''' Reports how an input step turned out, from Cancel through Failed; values are fixed at 0 to
    ''' 4.
    ''' </summary>
    Public Enum GoInputState
        Cancel = 0
        Start = 1
        [Continue] = 2
        Finish = 3
        Failed = 4
    End Enum

    Public Enum GoViewSheetStyle
        None = 0
        Home = 1
    End Enum

    Public Enum GoSheetStyle
        None = 0
        Home = 1
    End Enum

    ''' <summary>
    ''' How a view draws its background grid; None draws no grid.
    ''' </summary>
    Public Enum GoViewGridStyle
        None = 0
        Dot = 1
        Cross = 2
        Line = 3
        HorizontalLine = 4
        VerticalLine = 5
    End Enum

    ''' <summary>
    ''' A Flags enum, so values combine bitwise; None (0) disables no keys.
    ''' </summary>
    <Flags()> _
    Public Enum GoViewDisableKeys
        None = 0
        ArrowMove = 1
    End Enum

    ''' <summary>
    ''' Chooses the test used when picking selectable objects with a rectangle.
    ''' </summary>
    Public Enum GoPickInRectangleStyle
        ''' <summary>Objects that intersect the rectangle.</summary>
        SelectableOnlyIntersectsBounds = 0
        ''' <summary>Objects wholly inside the rectangle.</summary>
        SelectableOnlyContained = 1
    End Enum

    Public Enum GoStrokeStyle
        Line = 0
        Bezier = 1
    End Enum

    Public Enum GoStrokeArrowheadStyle
        Polygon = 0
        Circle = 1
        Cross = 2
    End Enum

    ''' <summary>
    ''' Read by GoPort.Paint: Invisible paints nothing, Object paints PortObject when one is set,
    ''' and Rectangle, like Object with no PortObject, paints the port's own shape.
    ''' </summary>
    Public Enum GoPortStyle
        [Object] = 0
        Invisible = 1
        Rectangle = 2
    End Enum

    Public Enum GoHandleStyle
        Rectangle = 0
        Diamond = 1
    End Enum

    ''' <summary>
    ''' Converts a SizeF to and from "w, h" in the invariant culture.
    ''' </summary>
    Public Class GoSizeFConverter
        Inherits TypeConverter

        ''' <summary>
        ''' Strings can be read on top of whatever the base converter already accepts.
        ''' </summary>
        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            Return destinationType Is GetType(String) OrElse MyBase.CanConvertTo(context, destinationType)
        End Function

        ''' <summary>
        ''' Values that are not strings go to the base converter; strings must be two numbers joined
        ''' by one comma.
        ''' </summary>
        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            Dim s As String = TryCast(value, String)
            If s Is Nothing Then
                Return MyBase.ConvertFrom(context, culture, value)
            End If
            ' Splitting on commas means a decimal comma breaks parsing: "1,5, 2" gives three parts
            ' and throws, while "1.5, 2" gives SizeF(1.5, 2); an empty string gives one part and
            ' also throws.
            Dim parts() As String = s.Split(","c)
            If parts.Length <> 2 Then
                Throw New FormatException("SizeF needs two numbers: " & s)
            End If
            ' Both numbers are parsed in the invariant culture whatever culture was passed, and
            ' Single.Parse throws on text that is not a number.
            Return New SizeF(Single.Parse(parts(0).Trim(), CultureInfo.InvariantCulture), Single.Parse(parts(1).Trim(), CultureInfo.InvariantCulture))
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            ' Writes "w, h" in the invariant culture, so SizeF(1.5, 2) becomes "1.5, 2", which
            ' ConvertFrom reads back to the same value.
            If destinationType Is GetType(String) AndAlso TypeOf value Is SizeF Then
                Dim sz As SizeF = CType(value, SizeF)
                Return sz.Width.ToString(CultureInfo.InvariantCulture) & ", " & sz.Height.ToString(CultureInfo.InvariantCulture)
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class

End Namespace

Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' A tree of links, rendered as nested lists.
    ''' </summary>
    <ToolboxData("<{0}:TreeView runat=server></{0}:TreeView>")> _
    Public Class TreeView
        Inherits BaseNavigator

        ''' <summary>
        ''' This is the root collection, owned by this control with no parent node. RootNodes
        ''' exposes it to the base navigator.
        ''' </summary>
        Private _nodes As TreeViewNodeCollection

        Public Sub New()
            _nodes = New TreeViewNodeCollection(Me, Nothing)
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property Nodes() As TreeViewNodeCollection
            Get
                Return _nodes
            End Get
        End Property

        Protected Overrides ReadOnly Property RootNodes() As NavigationNodeCollection
            Get
                Return _nodes
            End Get
        End Property

        ''' <summary>
        ''' The base class gets TreeViewNode objects from this factory whenever it calls CreateNode.
        ''' </summary>
        Protected Overrides Function CreateNode() As NavigationNode
            Return New TreeViewNode
        End Function
    End Class

    <ToolboxItem(False)> _
    Public Class TreeViewNode
        Inherits NavigationNode

        Public Sub New()
            ' Each node's child collection has no owning control and this node as parent. Nodes
            ' casts that inherited field back to its own type.
            MyBase.nodes = New TreeViewNodeCollection(Nothing, Me)
        End Sub

        <Browsable(False)> _
        Public Shadows ReadOnly Property Nodes() As TreeViewNodeCollection
            Get
                Return CType(MyBase.nodes, TreeViewNodeCollection)
            End Get
        End Property
    End Class

    <ToolboxItem(False)> _
    Public Class TreeViewNodeCollection
        Inherits NavigationNodeCollection

        ''' <summary>
        ''' Root collections pass the TreeView and Nothing. Child collections pass Nothing and their
        ''' parent node.
        ''' </summary>
        Public Sub New(ByVal oTreeView As TreeView, ByVal oParent As TreeViewNode)
            MyBase.New(oTreeView, oParent)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As TreeViewNode
            Get
                ' DirectCast throws if an entry is not a TreeViewNode. The typed Add keeps every
                ' entry added through it of that type.
                Return DirectCast(nodeList(index), TreeViewNode)
            End Get
        End Property

        Public Overloads Function Add(ByVal item As TreeViewNode) As Integer
            Return MyBase.Add(item)
        End Function
    End Class
End Namespace

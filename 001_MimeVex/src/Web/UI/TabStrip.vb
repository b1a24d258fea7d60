Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' A strip of tabs: the top-level tabs as a horizontal list of links, the tab of the
    ''' requested page marked "selected".
    ''' </summary>
    <ToolboxData("<{0}:TabStrip runat=server></{0}:TabStrip>")> _
    Public Class TabStrip
        Inherits BaseMenu

        ''' <summary>
        ''' These are the top-level tabs. Each TabStripTab carries its own child collection, but
        ''' only this level is rendered.
        ''' </summary>
        Private _tabs As TabStripTabCollection

        Public Sub New()
            _tabs = New TabStripTabCollection(Me, Nothing)
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property Tabs() As TabStripTabCollection
            Get
                Return _tabs
            End Get
        End Property

        Protected Overrides ReadOnly Property RootNodes() As NavigationNodeCollection
            Get
                Return _tabs
            End Get
        End Property

        ''' <summary>
        ''' The base class gets TabStripTab objects from this factory whenever it calls CreateNode.
        ''' </summary>
        Protected Overrides Function CreateNode() As NavigationNode
            Return New TabStripTab
        End Function

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            ' The current node is found once per render and compared by reference. A tab gets the
            ' selected class only if it is the exact object returned, so a match deeper in the
            ' tree marks no tab.
            Dim current As NavigationNode = FindCurrentNode(_tabs)
            writer.Write("<ul class=""tabstrip"">")
            For Each tab As TabStripTab In _tabs
                If tab Is current Then
                    writer.Write("<li class=""selected"">")
                Else
                    writer.Write("<li>")
                End If
                RenderNodeLink(writer, tab)
                writer.Write("</li>")
            Next
            writer.Write("</ul>")
        End Sub
    End Class

    <ToolboxItem(False)> _
    Public Class TabStripTab
        Inherits BaseMenuItem

        Public Sub New()
            ' The child collection has no owning control and this tab as parent. Tabs casts the
            ' same inherited field back to its own type.
            nodes = New TabStripTabCollection(Nothing, Me)
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property Tabs() As TabStripTabCollection
            Get
                Return CType(nodes, TabStripTabCollection)
            End Get
        End Property
    End Class
End Namespace

Imports System.ComponentModel

Namespace Web.UI
    ''' <summary>
    ''' A node of a navigation control (menu item, site-map node...). Every value lives in the
    ''' Properties table under its name, as the site-map XML gives it; a key never set reads as "".
    ''' Each subclass fills nodes with its typed child collection.
    ''' </summary>
    <ToolboxItem(False)> _
    Public Class NavigationNode
        Friend Properties As New Hashtable(StringComparer.OrdinalIgnoreCase)
        Friend nodes As NavigationNodeCollection
        Private _parentNode As NavigationNode
        Private _navigator As BaseNavigator

        Private Function GetString(ByVal key As String) As String
            Dim actualValue As String = CType(Me.Properties(key), String)
            If (actualValue Is Nothing) Then
                Return ""
            End If
            Return actualValue
        End Function

        <DefaultValue("")> _
        Public Property ID() As String
            Get
                Return GetString("ID")
            End Get
            Set(ByVal Value As String)
                Me.Properties("ID") = Value
            End Set
        End Property

        <DefaultValue("")> _
        Public Property Text() As String
            Get
                Return GetString("Text")
            End Get
            Set(ByVal Value As String)
                Me.Properties("Text") = Value
            End Set
        End Property

        <DefaultValue("")> _
        Public Property NavigateUrl() As String
            Get
                Return GetString("NavigateUrl")
            End Get
            Set(ByVal Value As String)
                Me.Properties("NavigateUrl") = Value
            End Set
        End Property

        <DefaultValue("")> _
        Public Property Value() As String
            Get
                Return GetString("Value")
            End Get
            Set(ByVal sValue As String)
                Me.Properties("Value") = sValue
            End Set
        End Property

        ''' <summary>
        ''' The node whose collection holds this one; Nothing for a root node.
        ''' </summary>
        <Browsable(False)> _
        Public Property ParentNode() As NavigationNode
            Get
                Return _parentNode
            End Get
            Friend Set(ByVal Value As NavigationNode)
                _parentNode = Value
            End Set
        End Property

        ''' <summary>
        ''' The control the node belongs to: the one its collection was made for, else its parent's.
        ''' </summary>
        <Browsable(False)> _
        Public Property Navigator() As BaseNavigator
            Get
                If _navigator Is Nothing AndAlso _parentNode IsNot Nothing Then Return _parentNode.Navigator
                Return _navigator
            End Get
            Friend Set(ByVal Value As BaseNavigator)
                _navigator = Value
            End Set
        End Property
    End Class
End Namespace

' GridBase keeps its state in an XML node and exposes its attributes as properties through
' GetAttribute and SetAttribute. The default constructor builds the root element from the
' registry's tag name and attaches Columns, while the other constructor wraps given markup. Both
' stamp version 3. Columns is created on first read if absent. DeserializeChildren swaps the inner
' XML and restores a DataSources child when the new markup lacks one.
Imports System
Imports System.ComponentModel
Imports System.Xml
Imports MimeVex.Web.UI.XGrid.Foundation
Namespace Web.UI.XGrid.Components.Grid
    Public Class GridBase
        Inherits MimeVex.Web.UI.XGrid.Components.Model.DataComponent
        ''' <summary>
        ''' These shared keys are the attribute names behind Height, Left, Top and Width.
        ''' </summary>
        Private Shared HeightKey As String = "height"
        Private Shared LeftKey As String = "left"
        Private Shared TopKey As String = "top"
        Private Shared WidthKey As String = "width"
        Protected autoSave As Boolean

#Region " Constructors "
        Public Sub New()
            ' The markup is built as "<tag xmlns:prefix='uri'/>", with the tag taken from
            ' GridBase's GridRegistry entry and the prefix and URI from XmlNamespace.
            MyBase.New("<" & GridRegistry.Registrants(GetType(MimeVex.Web.UI.XGrid.Components.Grid.GridBase)).TagName & " xmlns:" & XmlNamespace.Prefix & "='" & XmlNamespace.Uri & "'/>", GridFactory.GetInstance())

            AttachChild(New MimeVex.Web.UI.XGrid.Components.Grid.Columns())

            ' Version is set after construction, so it overwrites any version attribute in the
            ' supplied markup too, as in the other constructor.
            SetAttribute("version", "3")
        End Sub
        Public Sub New(ByVal Xml As String)
            MyBase.New(Xml, GridFactory.GetInstance())
            SetAttribute("version", "3")
        End Sub
#End Region


#Region " Children "
        Public ReadOnly Property Columns() As Columns
            Get
                ' Reading Columns can change the XML: when no Columns child exists, a new one is
                ' added by its registered tag name and returned.
                Dim cols As Components.Grid.Columns = CType(GetSerializer(GridRegistry.Registrants(GetType(Components.Grid.Columns))), Components.Grid.Columns)
                If cols Is Nothing Then
                    cols = CType(AddNewSerializer(GridRegistry.Registrants(GetType(Components.Grid.Columns)).TagName), Components.Grid.Columns)
                End If
                Return cols
            End Get
        End Property
#End Region

#Region " Properties "
        Friend Property Height() As String
            Get
                Return GetAttribute(HeightKey)
            End Get
            Set(ByVal Value As String)
                SetAttribute(HeightKey, Value)
            End Set
        End Property

        Public Property Left() As String
            Get
                Return GetAttribute(LeftKey)
            End Get
            Set(ByVal Value As String)
                SetAttribute(LeftKey, Value)
            End Set
        End Property

        Public Property PrimaryDatasourceSize() As Long
            Get
                ' The size is stored as the attribute "primaryDatasourceSize" and read back
                ' through GetLongAttribute.
                Return GetLongAttribute("primaryDatasourceSize")
            End Get
            Set(ByVal Value As Long)
                SetAttribute("primaryDatasourceSize", Value)
            End Set
        End Property

        Public Property Top() As String
            Get
                Return GetAttribute(TopKey)
            End Get
            Set(ByVal Value As String)
                SetAttribute(TopKey, Value)
            End Set
        End Property

        Friend Property Width() As String
            Get
                Return GetAttribute(WidthKey)
            End Get
            Set(ByVal Value As String)
                SetAttribute(WidthKey, Value)
            End Set
        End Property

        Friend Sub DeserializeChildren(ByVal Xml As String)
            ' objectHash is cleared along with the inner XML so nothing from the previous children
            ' stays in it.
            Me.objectHash.Clear()
            Me._xmlNode.InnerXml = Xml
            ' Markup without data sources still gets them, as the constructors ensure.
            If GetSerializer(Model.ComponentModelRegistry.Registrants(GetType(Model.DataSources))) Is Nothing Then
                AddNewSerializer(Model.ComponentModelRegistry.Registrants(GetType(Model.DataSources)).TagName)
            End If
        End Sub
#End Region
    End Class
End Namespace

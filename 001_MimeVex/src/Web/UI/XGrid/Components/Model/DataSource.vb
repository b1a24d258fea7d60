Imports MimeVex.Web.UI.XGrid.Foundation

Namespace Web.UI.XGrid.Components.Model
    ''' <summary>
    ''' Creates the model's serializers (data sources, structure, rows).
    ''' </summary>
    Public Class ComponentModelFactory
        Inherits RegistrySerializerFactory

        ''' <summary>
        ''' A single shared factory; the DataSource constructor passes it to the base.
        ''' </summary>
        Private Shared _instance As New ComponentModelFactory

        Public Shared Function GetInstance() As ISerializerFactory
            Return _instance
        End Function

        Public Overrides ReadOnly Property Registry() As SerializerRegistry
            Get
                Return ComponentModelRegistry.Registrants
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One data source of a component: its rows and their structure, bound from Source.
    ''' </summary>
    Public Class DataSource
        Inherits CollectionSerializerItem

        ''' <summary>
        ''' Only stored here. DataBind copies it, together with _dataMember, onto the Rows child.
        ''' </summary>
        Private _source As Object
        Private _dataMember As String

        Public Sub New()
            ' A new data source gets the model factory and its own profile from the model
            ' registry.
            MyBase.New(ComponentModelFactory.GetInstance(), ComponentModelRegistry.Registrants(GetType(DataSource)))
        End Sub

        ''' <summary>
        ''' Used when the object is read from existing XML, for example by a factory's Create(tag,
        ''' node).
        ''' </summary>
        Public Sub New(ByVal Node As System.Xml.XmlNode)
            MyBase.New(Node)
        End Sub

        Public Property Source() As Object
            Get
                Return _source
            End Get
            Set(ByVal value As Object)
                _source = value
            End Set
        End Property

        Public Property DataMember() As String
            Get
                Return _dataMember
            End Get
            Set(ByVal value As String)
                _dataMember = value
            End Set
        End Property

        ''' <summary>
        ''' Reading this property can add a child: GetChild creates a Rows element if none is found.
        ''' </summary>
        Public ReadOnly Property Rows() As Rows
            Get
                Return CType(GetChild(GetType(Rows)), Rows)
            End Get
        End Property

        Public ReadOnly Property [Structure]() As DatasourceStructure
            Get
                Return CType(GetChild(GetType(DatasourceStructure)), DatasourceStructure)
            End Get
        End Property

        ''' <summary>
        ''' Resolves the profile of the requested type and looks for an existing child with it. A
        ''' new child is added under the profile's tag only when the lookup returns Nothing.
        ''' </summary>
        Private Function GetChild(ByVal type As Type) As Serializer
            Dim profile As SerializerProfile = ComponentModelRegistry.Registrants(type)
            Dim child As Serializer = GetSerializer(profile)
            If child Is Nothing Then
                child = AddNewSerializer(profile.TagName)
            End If
            Return child
        End Function

        ''' <summary>
        ''' Fills the rows and the structure from Source (and DataMember).
        ''' </summary>
        Public Sub DataBind()
            ' Held in a local so Rows, and therefore GetChild, is evaluated once. The rows get
            ' Source and DataMember and bind first; Structure.DataBind then receives this data
            ' source after its rows are filled.
            Dim r As Rows = Rows
            r.Source = _source
            r.DataMember = _dataMember
            r.DataBind()
            [Structure].DataBind(Me)
        End Sub
    End Class
End Namespace

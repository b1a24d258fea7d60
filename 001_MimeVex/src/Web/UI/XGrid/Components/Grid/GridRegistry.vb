Imports System.Xml
Imports MimeVex.Web.UI.XGrid.Foundation

Namespace Web.UI.XGrid.Components.Grid
    ''' <summary>
    ''' Tags and classes of the grid. Editor tags end with the abstract editor's tag, which
    ''' Column.Editor looks for by suffix.
    ''' </summary>
    Public Class GridRegistry
        Inherits SerializerRegistry

        ''' <summary>
        ''' Filled on the first read of Registrants and kept for the process, apart from the shared
        ''' registry the base class exposes.
        ''' </summary>
        Private Shared _registrants As SerializerRegistry

        ''' <summary>
        ''' Friend, so only this assembly can build one; other code reads the Registrants property,
        ''' which also registers the classes.
        ''' </summary>
        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Each call adds a tag-to-class profile. The grid's profile is the only one given an extra
        ''' first argument, "id"; every other profile passes just the tag and the type.
        ''' </summary>
        Friend Overrides Sub RegisterClasses()
            Register(New SerializerProfile("id", "ntb:grid", GetType(GridBase)))
            Register(New SerializerProfile("ntb:columns", GetType(Columns)))
            Register(New SerializerProfile("ntb:textcolumn", GetType(TextColumn)))
            Register(New SerializerProfile("ntb:numbercolumn", GetType(NumberColumn)))
            Register(New SerializerProfile("ntb:datecolumn", GetType(DateColumn)))
            Register(New SerializerProfile("ntb:editor", GetType(Editor)))
            Register(New SerializerProfile("ntb:texteditor", GetType(TextEditor)))
            Register(New SerializerProfile("ntb:textareaeditor", GetType(TextAreaEditor)))
            Register(New SerializerProfile("ntb:lookupeditor", GetType(LookupEditor)))
            Register(New SerializerProfile("ntb:listboxeditor", GetType(ListboxEditor)))
            Register(New SerializerProfile("ntb:checkboxeditor", GetType(CheckboxEditor)))
            Register(New SerializerProfile("ntb:passwordeditor", GetType(PasswordEditor)))
            Register(New SerializerProfile("ntb:imageeditor", GetType(ImageEditor)))
            Register(New SerializerProfile("ntb:linkeditor", GetType(LinkEditor)))
            Register(New SerializerProfile("ntb:numbereditor", GetType(NumberEditor)))
            Register(New SerializerProfile("ntb:dateeditor", GetType(DateEditor)))
        End Sub

        ''' <summary>
        ''' Kept in a field of its own: the base's shared instance belongs to ComponentModelRegistry.
        ''' </summary>
        Public Shared Shadows ReadOnly Property Registrants() As SerializerRegistry
            Get
                ' RegisterClasses runs on the local object before the field is assigned, so within
                ' one thread the field only ever holds a fully registered registry.
                If _registrants Is Nothing Then
                    Dim registry As New GridRegistry
                    registry.RegisterClasses()
                    _registrants = registry
                End If
                Return _registrants
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Creates the grid's serializers, and the model's ones (data sources...) the grid holds.
    ''' </summary>
    Public Class GridFactory
        Inherits RegistrySerializerFactory

        ''' <summary>
        ''' Built when the type is initialized; GetInstance returns this same object on every call.
        ''' </summary>
        Private Shared _instance As New GridFactory

        Public Shared Function GetInstance() As ISerializerFactory
            Return _instance
        End Function

        ''' <summary>
        ''' Create on this factory resolves tags against the grid registry, and FindProfile below
        ''' widens that lookup.
        ''' </summary>
        Public Overrides ReadOnly Property Registry() As SerializerRegistry
            Get
                Return GridRegistry.Registrants
            End Get
        End Property

        ''' <summary>
        ''' Grid tags are checked first, then the model's tags. A tag registered in both resolves to
        ''' the grid's class. If neither registry knows the tag, Nothing is returned and GetProfile
        ''' in RegistrySerializerFactory throws ArgumentException.
        ''' </summary>
        Protected Overrides Function FindProfile(ByVal xmlTagName As String) As SerializerProfile
            Dim profile As SerializerProfile = GridRegistry.Registrants(xmlTagName)
            If profile Is Nothing Then
                profile = Model.ComponentModelRegistry.Registrants(xmlTagName)
            End If
            Return profile
        End Function
    End Class

    ''' <summary>
    ''' An editor whose choices come from data.
    ''' </summary>
    Public MustInherit Class DataboundEditor
        Inherits Editor

        ''' <summary>
        ''' Protected, so only subclasses construct it. The profile overload starts a new object,
        ''' and the node overload wraps XML that already exists.
        ''' </summary>
        Protected Sub New(ByVal profile As SerializerProfile)
            MyBase.New(profile)
        End Sub

        Protected Sub New(ByVal Node As XmlNode)
            MyBase.New(Node)
        End Sub
    End Class

    ''' <summary>
    ''' An editor that looks its value up in a list.
    ''' </summary>
    Public Class LookupEditor
        Inherits DataboundEditor

        Public Sub New()
            ' A new editor looks up its own profile by type in the grid registry, where
            ' "ntb:lookupeditor" is registered.
            MyBase.New(GridRegistry.Registrants(GetType(LookupEditor)))
        End Sub

        ''' <summary>
        ''' Lets a subclass pass its own profile in place of the lookup editor's.
        ''' </summary>
        Protected Sub New(ByVal profile As SerializerProfile)
            MyBase.New(profile)
        End Sub

        ''' <summary>
        ''' The constructor RegistrySerializerFactory.Create(tag, node) reaches through reflection
        ''' when it reads existing XML.
        ''' </summary>
        Public Sub New(ByVal Node As XmlNode)
            MyBase.New(Node)
        End Sub
    End Class
End Namespace

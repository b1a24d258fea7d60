Imports MimeVex.Web.UI.XGrid.Components.Model.ModelSerializers
Imports MimeVex.Web.UI.XGrid.Foundation

Namespace Web.UI.XGrid.Components.Model
    Partial Public MustInherit Class DataComponent
        Inherits Component

        ''' <summary>
        ''' Four shared action codes, the last one empty, visible to the whole assembly.
        ''' </summary>
        Friend Shared UpdateActionList As String() = New String() {"i", "u", "d", ""}

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(ByVal factory As ISerializerFactory)
            ' Starts from an empty root element, so the data sources serializer must always be
            ' added here.
            MyBase.New("<root/>", factory)
            ' In all cases, we need to ensure that we've got our data sources
            AddNewSerializer(ComponentModelRegistry.Registrants(GetType(DataSources)).TagName)
        End Sub

        ''' <summary>
        ''' Constructor overload allows a raw XML string to be passed in.
        ''' </summary>
        ''' <param name="xml">a raw XML string</param>
        ''' <param name="factory">Allows more control over how much of the XML loads</param>
        Protected Sub New(ByVal xml As String, ByVal factory As ISerializerFactory)
            MyBase.New(xml, factory)
            ' In all cases, we need to ensure that we've got our data sources
            If GetSerializer(ComponentModelRegistry.Registrants(GetType(DataSources))) Is Nothing Then
                AddNewSerializer(ComponentModelRegistry.Registrants(GetType(DataSources)).TagName)
            End If
        End Sub

        ''' <summary>
        ''' Used for quick reference to the component's data sources
        ''' </summary>
        Public ReadOnly Property DataSources() As DataSources
            Get
                ' Only the protected constructors add data sources; the parameterless constructor
                ' does not.
                Return CType(CObj(GetSerializer(ComponentModelRegistry.Registrants(GetType(DataSources)))), DataSources)
            End Get
        End Property

    End Class
End Namespace

' Builds the serializer registry for the grid's data model classes on first use, mapping each XML
' tag to its class, and returns that one registry from Registrants, which shadows the base
' property.
Imports MimeVex.Web.UI.XGrid.Foundation

Namespace Web.UI.XGrid.Components.Model

    Public Class ComponentModelRegistry
        Inherits SerializerRegistry

        Private Shared ReadOnly registrantsLock As New Object()

        Friend Sub New()
            MyBase.New()
        End Sub

        Friend Overrides Sub RegisterClasses()

            ' Register ignores a second profile for a class already registered, so each class
            ' keeps the first tag it is given here.
            Register(New SerializerProfile("id", "ntb:datasource", GetType(DataSource)))

            Register(New SerializerProfile("ntb:datasources", GetType(DataSources)))

            Register(New SerializerProfile("ntb:datasourcestructure", GetType(DatasourceStructure)))

            Register(New SerializerProfile("xi", "ntb:e", GetType(Row)))

            Register(New SerializerProfile("ntb:data", GetType(Rows)))
        End Sub

        Public Shared Shadows ReadOnly Property Registrants() As SerializerRegistry

            Get
                ' The lock makes concurrent first calls build the registry only once.
                SyncLock registrantsLock
                    If instance Is Nothing Then
                        Dim registry As New ComponentModelRegistry()
                        ' Runs before the assignment, so instance is set only once the classes are
                        ' registered.
                        registry.RegisterClasses()
                        instance = registry
                    End If

                    Return instance
                End SyncLock
            End Get
        End Property
    End Class
End Namespace

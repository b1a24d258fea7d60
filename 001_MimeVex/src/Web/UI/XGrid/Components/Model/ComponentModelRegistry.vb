Imports MimeVex.Web.UI.XGrid.Foundation

Namespace Web.UI.XGrid.Components.Model

    Public Class ComponentModelRegistry
        Inherits SerializerRegistry

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Two-argument profiles set only a tag name and a type. The three-argument ones also pass
        ''' a first string ("id", "xi").
        ''' </summary>
        Friend Overrides Sub RegisterClasses()

            Register(New SerializerProfile("id", "ntb:datasource", GetType(DataSource)))

            Register(New SerializerProfile("ntb:datasources", GetType(DataSources)))

            Register(New SerializerProfile("ntb:datasourcestructure", GetType(DatasourceStructure)))

            Register(New SerializerProfile("xi", "ntb:e", GetType(Row)))

            Register(New SerializerProfile("ntb:data", GetType(Rows)))
        End Sub

        ''' <summary>
        ''' Shadows the base Registrants, which returns Nothing. The registry is created and filled
        ''' on first access, and later calls return the same object.
        ''' </summary>
        Public Shared Shadows ReadOnly Property Registrants() As SerializerRegistry

            Get
                If instance Is Nothing Then
                    instance = New ComponentModelRegistry()
                    ' Runs after the assignment, so instance is already set while the classes are
                    ' being registered.
                    instance.RegisterClasses()
                End If

                Return instance
            End Get
        End Property
    End Class
End Namespace

' Keeps serializer profiles in two hashtables, one keyed by class name and one by XML tag, filled
' by Register and read through the two Item indexers; subclasses fill them in RegisterClasses and
' expose a shared instance.
Imports Logging = System.Diagnostics

Namespace Web.UI.XGrid.Foundation

    Public MustInherit Class SerializerRegistry

        ' hashtable containing <ClassName, Profile>
        Protected classTable As Hashtable

        ''' <summary>
        ''' Shared, so one field serves this class and every subclass.
        ''' </summary>
        Protected Shared instance As SerializerRegistry

        ' hashtable containing <TagName, Profile>
        Protected tagTable As Hashtable

        Protected Sub New()
            classTable = New Hashtable()
            tagTable = New Hashtable()
        End Sub

        Public Sub Register(ByVal profile As SerializerProfile)

            ' A profile whose class is already present is skipped, while a new class whose tag is
            ' already taken makes tagTable.Add throw.
            If Not classTable.ContainsKey(profile.ClassName) Then
                classTable.Add(profile.ClassName, profile)
                tagTable.Add(profile.TagName, profile)
            End If
        End Sub

        Default Public ReadOnly Property Item(ByVal classType As Type) As SerializerProfile

            Get
                ' Looks up by FullName, so ClassName must hold the full type name; an unknown key
                ' gives Nothing.
                Return CType(classTable(classType.FullName), SerializerProfile)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal xmlTagName As String) As SerializerProfile

            Get
                Return CType(tagTable(xmlTagName), SerializerProfile)
            End Get
        End Property

        Friend Overridable Sub RegisterClasses()
        End Sub

        ' Obsolete, because it creates an implicit
        ' dependency on the XGrid module when using SerializerRegistry.
        Public Shared ReadOnly Property Registrants() As SerializerRegistry

            Get
                Return Nothing
            End Get
        End Property
    End Class
End Namespace

' Keeps DataSource objects stored as child nodes of an XML node, with lookup by position or by Id.
' When built from existing XML, it ensures an entry with Id "_default" exists, creating one if
' absent, and PrimaryData returns that entry. The parameterless constructor does not add it, so
' PrimaryData can be Nothing until one is added.
Imports System.Web.UI

Imports MimeVex.Web.UI.XGrid.Foundation
Imports MimeVex.Web.UI.XGrid.Components
Imports MimeVex.Web.UI.XGrid.Components.Persistence
Imports MimeVex.Web.UI.XGrid.Components.UI
Imports MimeVex.Web.UI.XGrid.Components.Filters

Namespace Web.UI.XGrid.Components.Model
Public Class DataSources
	Inherits CollectionSerializer
	Public Const PrimaryDataSourceId As String = "_default"

	Public Sub New()
		MyBase.New(ComponentModelFactory.GetInstance, ComponentModelRegistry.Registrants(GetType(DataSources)))
	End Sub

	Public Sub New(ByVal Node As System.Xml.XmlNode)
		MyBase.New(Node, ComponentModelFactory.GetInstance)
		If Me(PrimaryDataSourceId) Is Nothing Then
			AddNewDataSource(PrimaryDataSourceId)
		End If
	End Sub

	Public Overloads Function AddNewDataSource(ByVal id As String) As DataSource
        Dim currentDataSource As New DataSource
        currentDataSource.Id = id
        ' Add imports the node into this collection's document and returns its index. The integer
        ' indexer therefore hands back this same DataSource, now bound to the imported copy.
        Return Me(MyBase.Add(currentDataSource))
	End Function

	Default Public Overloads Property Item(ByVal index As Integer) As DataSource
		Get
			Return CType(MyBase.getItem(index), DataSource)
		End Get
		Set(ByVal Value As DataSource)
			MyBase.setItem(index, Value)
		End Set
	End Property

	Default Public ReadOnly Overloads Property Item(ByVal id As String) As DataSource
		Get
			' Linear scan: with duplicate ids the first match wins, and no match returns Nothing.
			For Each currentDataSource As DataSource In Me
				If currentDataSource.Id = id Then
					Return currentDataSource
				End If
			Next
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property PrimaryData() As DataSource
		Get
			Return Me(DataSources.PrimaryDataSourceId)
		End Get
	End Property

End Class
End Namespace

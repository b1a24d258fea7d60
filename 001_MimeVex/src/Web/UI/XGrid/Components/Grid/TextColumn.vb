' Builds a column either from the registry entry for its own type or from a given XML node.
Namespace Web.UI.XGrid.Components.Grid
Public Class TextColumn
	Inherits Column

	Public Sub new()
		MyBase.New(GridRegistry.Registrants(GetType(TextColumn)))
	End Sub

	Public Sub New(ByVal Node As System.Xml.XmlNode)
		MyBase.New(Node)
	End Sub


End Class
End Namespace

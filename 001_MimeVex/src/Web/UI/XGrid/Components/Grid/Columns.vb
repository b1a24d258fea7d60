' Holds a grid's Column objects as a CollectionSerializer whose items live as child nodes of one
' XML node. The parameterless constructor starts from GridFactory and the profile registered for
' Columns, while the XmlNode constructor wraps existing XML. The indexer casts the base class's
' lazily created items to Column.
Imports System.Web.UI
Imports System.Xml
Imports MimeVex.Web.UI.XGrid.Foundation
Imports Microsoft.VisualBasic

Namespace Web.UI.XGrid.Components.Grid
<ParseChildren(True), PersistChildren(False), System.ComponentModel.Editor(GetType(ColumnsCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Class Columns
	Inherits CollectionSerializer

	Public Sub New()
		MyBase.New(GridFactory.GetInstance, GridRegistry.Registrants(GetType(Columns)))
	End Sub
	Public Sub New(ByVal Node As System.Xml.XmlNode)
		MyBase.New(Node, GridFactory.GetInstance)
	End Sub

	Default Public Overloads Property Item(ByVal index As Integer) As Column
		Get
			Return CType(MyBase.getItem(index), Column)
		End Get
		Set(ByVal Value As Column)
			MyBase.setItem(index, Value)
		End Set
	End Property

End Class
End Namespace

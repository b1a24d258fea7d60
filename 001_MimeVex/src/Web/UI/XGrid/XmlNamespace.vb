' Holds the shared, writable prefix and URI for the grid's XML namespace.
Namespace Web.UI.XGrid
Public Class XmlNamespace
	Public Shared Prefix As String = "ntb"
	Public Shared Uri As String = "http://www.gridvendor.example"
End Class
End Namespace

' Gives a Grid control its design-time rendering and markup persistence. The designer casts its
' component to Grid, draws a bordered placeholder table whose size comes from the grid's Width and
' Height, and writes the inner XML of the grid's XML node back as the control's inner markup.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Web.UI.Design
Imports System.Web.UI

Namespace Web.UI.XGrid.Designer
Public Class SerializerControlDesigner
	Inherits System.Web.UI.Design.ControlDesigner

	Public Overrides Function GetDesignTimeHtml() As String
		' The cast throws if this designer is attached to anything but a Grid.
		Dim g As Grid = CType(Component, Grid)
		Return "<table style='BORDER-RIGHT: #000000 1px solid; BORDER-TOP: #000000 1px solid; FONT-SIZE: 10pt; BORDER-LEFT: #000000 1px solid; WIDTH: " & g.Width.ToString & "; BORDER-BOTTOM: #000000 1px solid; FONT-FAMILY: Tahoma, Arial; HEIGHT: " & g.Height.ToString & ";  border-collapse: collapse'>" & _
			"<TR style='height:20px;BACKGROUND-COLOR: whitesmoke;color:black'>" & _
			vbTab & "<th>MimeVex.Web.UI.XGrid Grid</th><tr><td></td></tr></table>"
	End Function

	Protected Overrides Function GetEmptyDesignTimeHtml() As String
		Return "<ntb:grid></ntb:grid>"
	End Function

	Public Overrides Function GetPersistInnerHtml() As String
		Dim g As Grid = CType(MyBase.Component, Grid)
		Return g.XmlNode.InnerXml
	End Function

	Public Overrides Sub UpdateDesignTimeHtml()
		MyBase.UpdateDesignTimeHtml()

	End Sub

End Class
End Namespace

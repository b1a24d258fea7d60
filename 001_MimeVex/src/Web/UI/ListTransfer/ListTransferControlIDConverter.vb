' Supplies the designer's drop-down for a control ID property, listing the IDs of the ListControl
' components in the design container in sorted order. The list is only a suggestion, so any typed
' ID is still accepted.
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.ListTransfer
	Public Class ListTransferControlIDConverter
		Inherits StringConverter

		Protected Overridable Function GetControls(ByVal container As IContainer) As Object()
			Dim controls As New ArrayList()
			Dim c As Control
			For Each co As IComponent In container.Components
				c = TryCast(co, Control)
				' TryCast gives Nothing for components that are not controls, and the TypeOf test
				' is then False, so they are skipped.
				If TypeOf c Is ListControl Then
					controls.Add(String.Copy(c.ID))
				End If
			Next
			controls.Sort()
			Return controls.ToArray()
		End Function

		Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
			' Without a design context or container there is nothing to list, and Nothing is
			' returned.
			If context IsNot Nothing AndAlso context.Container IsNot Nothing Then
				Dim values() As Object = GetControls(context.Container)
				If values IsNot Nothing Then
					Return New StandardValuesCollection(values)
				End If
			End If
			Return Nothing
		End Function

		Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
			Return False
		End Function

		Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
			Return True
		End Function

		Public Sub New()
		End Sub
	End Class
End Namespace

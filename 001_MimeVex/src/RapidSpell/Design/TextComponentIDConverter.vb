Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Web.UI
Imports MimeVex.RapidSpell

Namespace RapidSpell.Design
	'Another way to get a drop-down combo for property grid
	<System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand)> _
	Friend Class TextComponentIDConverter
		Inherits TypeConverter
		''' <summary>
		''' Only strings can be converted from; every other source type is refused.
		''' </summary>
		Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
			If sourceType Is GetType(String) Then
				Return True
			End If
			Return False
		End Function
		''' <summary>
		''' A null value becomes an empty string, and a non-string value throws the base
		''' convert-from exception.
		''' </summary>
		Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
			If Not value Is Nothing Then
				If Not value.GetType() Is GetType(String) Then
					Throw MyBase.GetConvertFromException(value)
				End If
				Return CType(value, String)
			End If
			Return String.Empty
		End Function

		''' <summary>
		''' Lists the IDs of the spell checker's sibling controls, leaving out the checker itself
		''' and any control whose ID is null or empty.
		''' </summary>
		Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
			' Returns the set of Text Entry Component IDs
			Dim values As String() = Nothing

			If (Not context Is Nothing) Then
				' Need a reference to the spell checker control being configured
				Dim control As IComponent = TryCast(context.Instance, IComponent)
				If Not control Is Nothing Then
					' The cast throws if the edited component is not a RapidSpellWInline; its
					' parent supplies the siblings.
					Dim RapidSpell As Control = CType(control, RapidSpellWInline).Parent
					Dim containerNode As New ArrayList

					' Populate the array of Text Entry Component IDs by iterating
					' the parent's Control collection
					If RapidSpell.Controls.Count <> 0 Then
						For Each c As Control In RapidSpell.Controls
							If (Not c Is Nothing) Then
								If Not c Is CType(control, RapidSpellWInline) Then
									If Not c.ID Is Nothing Then
										If Not c.ID.Equals("") Then
											containerNode.Add(c.ID)
										End If
									End If
								End If
							End If
						Next
						' Copy the Text Entry Component IDs to the output string array
						values = CType(containerNode.ToArray(System.Type.GetType("System.String")), String())
					End If
				End If

				' With no siblings, an empty array is sorted and returned instead of null.
				If values Is Nothing Then
					values = New String(-1) {}
				End If
				' Sort the Text Entry Component IDs: the ones that contain the term "Text"
				' are first on the list
				[Array].Sort(values, New SComp)
			End If
			Return New StandardValuesCollection(values)
		End Function

		Private Class SComp
			Implements IComparer
			''' <summary>
			''' Case-insensitive order with IDs containing "text" first, e.g. "Notes", "TextBox1",
			''' "comments" sorts to "TextBox1", "comments", "Notes".
			''' </summary>
			Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
				Dim sFirst As String = CType(a, String).ToLower()
				Dim sSecond As String = CType(b, String).ToLower()

				If sFirst.IndexOf("text") > -1 AndAlso sSecond.IndexOf("text") = -1 Then
					Return -1
				End If

				If sSecond.IndexOf("text") > -1 AndAlso sFirst.IndexOf("text") = -1 Then
					Return 1
				End If

				Return String.Compare(sFirst, sSecond)
			End Function

		End Class

		''' <summary>
		''' False lets the user type an ID that is not in the list.
		''' </summary>
		Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
			Return False
		End Function

		''' <summary>
		''' The drop-down is offered only when the edited instance is a component.
		''' </summary>
		Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
			If TypeOf (context.Instance) Is IComponent Then
				Return True
			Else
				Return False
			End If
		End Function

		Private Function getSubControls(ByVal control As Control) As IList
			' Recursive code to get the subcontrols of a control
			Dim controls As New ArrayList(control.Controls)
			Dim node As Control

			For Each node In control.Controls
				If controls.Count < 20 Then
					controls.AddRange(CType(Me.getSubControls(node), ICollection))
				Else
					Return CType(controls, IList)
				End If
			Next node

			Return CType(controls, IList)
		End Function

	End Class
End Namespace

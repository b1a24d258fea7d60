' Converts a RapidSpellWebLauncherCollection to and from a comma-separated string for design-time
' property editing. It also converts the collection to an InstanceDescriptor, so designer
' serialization can rebuild it through a constructor that takes one string. ConvertFrom splits the
' text on commas and adds each piece in order, and the String branch of ConvertTo joins the items
' with commas. Text therefore round-trips unchanged as long as no item contains a comma.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization

Namespace RapidSpell.Design
	Class RapidSpellWebLauncherCollectionConverter
		Inherits TypeConverter


		''' <summary>
		''' Only string input is accepted, and any other source type returns False without asking
		''' the base class.
		''' </summary>
		Public Overloads Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
			If sourceType Is GetType(String) Then
				Return True
			End If
			Return False
		End Function


		Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal targetType As Type) As Boolean
			If targetType Is GetType(String) OrElse targetType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
				Return True
			End If
			Return MyBase.CanConvertTo(context, targetType)
		End Function

	
		Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
			' A null value gives String.Empty rather than an empty collection.
			If value Is Nothing Then
				Return String.Empty
			End If
			Try
				If value.GetType() Is GetType(String) Then
					' No trimming is done, so "a, b" gives the items "a" and " b" with the leading
					' space kept, and an empty string gives one empty item.
					Dim links As String() = DirectCast(value, String).Split(","c)
					Dim c As New RapidSpellWebLauncherCollection
					For i As Integer = 0 To links.Length - 1

						c.Add(links(i))

					Next
					Return c
				Else
					' Non-string values that are not null give Nothing instead of a collection.
					Return Nothing
				End If
			Catch e As Exception
				' Any failure while building the collection is rethrown through
				' GetConvertFromException, with the input text and the inner message joined into
				' one string.
				Throw GetConvertFromException((CStr(value) & e.Message))
			End Try
		End Function


		Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal targetType As Type) As Object
			If targetType Is GetType(String) Then
				Dim s As String = ""

				Dim websList As RapidSpellWebLauncherCollection = Nothing
				Try
					If value Is Nothing Then
						Return s
					End If
					websList = DirectCast(value, RapidSpellWebLauncherCollection)

					' The cast result is held in a local only and has no effect on the string that
					' is built.
					If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
						Dim _websDef As RapidSpellWebMultiple = TryCast(context.Instance, RapidSpellWebMultiple)
					End If
					Dim i As Integer
					' A comma is written between items but not after the last, so the items "a"
					' and "b" give "a,b" and an empty collection gives "".
					For i = 0 To websList.Count - 1
						s &= websList(i)
						If i < websList.Count - 1 Then
							s &= ","
						End If
					Next i
				Catch ex As Exception
					s = "Internal error occured " & ex.Message
					Throw New Exception("Error occured;" & ex.Message)
				End Try
				Return s
			End If
			If targetType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
				Dim instance As Serialization.InstanceDescriptor = Nothing
				' This looks up a public constructor taking a single String; if there is none, the
				' descriptor stays Nothing and Nothing is returned.
				Dim ci As System.Reflection.ConstructorInfo = GetType(RapidSpellWebLauncherCollection).GetConstructor(New Type() {GetType(String)})
				Dim t As RapidSpellWebLauncherCollection = DirectCast(value, RapidSpellWebLauncherCollection)
				If Not ci Is Nothing Then
					instance = CreateInstanceDescriptor(ci, t)
				End If
				Return instance
			End If

			Return MyBase.ConvertTo(context, culture, value, targetType)
		End Function


		'Converts the value passed to create an InstanceDescriptor
		Private Function CreateInstanceDescriptor(ByVal ci As System.Reflection.ConstructorInfo, ByVal t As RapidSpellWebLauncherCollection) As System.ComponentModel.Design.Serialization.InstanceDescriptor
			' The constructor argument is whatever the collection's ToString returns.
			Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, New Object() {t.ToString()})
		End Function


		''' <summary>
		''' False lets the user type any value, not just one from a list.
		''' </summary>
		Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
			Return False
		End Function


		Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
			' Both branches return False, so no list of standard values is offered whatever the
			' context instance is.
			If TypeOf context.Instance Is IComponent Then
				Return False
			End If
			Return False
		End Function

	  
	End Class
End Namespace

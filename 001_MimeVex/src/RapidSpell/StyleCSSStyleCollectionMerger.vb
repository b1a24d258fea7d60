' Copies the visual settings of a WebControls Style into a CssStyleCollection, one CSS property at
' a time. SetCollection reads each style value and passes it to the setProperty overload that
' matches its type. Every overload either writes a CSS text value or removes the property when the
' style value is unset, so entries left over from an earlier merge do not survive. The Unit and
' FontUnit overloads format numbers with the invariant culture and add a CSS unit suffix from
' unitTypeInCSS.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Drawing
Imports System.Globalization

Namespace RapidSpell

	Friend Class StyleCSSStyleCollectionMerger

		Public Shared Sub SetCollection(ByVal _style As Style, ByVal cssCol As CssStyleCollection)

			'We don't set url and filter because they can affect 
			'the rendering of the UI (actual renderings of tabs, headers, borders)

			setProperty(_style.BackColor, "background-color", cssCol)
			setProperty(_style.ForeColor, "color", cssCol)

			setProperty(_style.BorderColor, "border-color", cssCol)
			setProperty(_style.BorderStyle, "border-style", cssCol)
			setProperty(_style.BorderWidth, "border-width", cssCol)

			setProperty(_style.Width, "width", cssCol)
			setProperty(_style.Height, "height", cssCol)


			'font
			setProperty(If(_style.Font.Bold, "bold", ""), "font-weight", cssCol)
			setProperty(If(_style.Font.Italic, "italic", ""), "font-style", cssCol)
			setProperty(_style.Font.Name, "font-family", cssCol)
			' Names is applied after Name to the same key, so its result replaces whatever the
			' Name call wrote, including a removal when the array is empty.
			setProperty(_style.Font.Names, "font-family", cssCol)

			' The three parts are always joined by two spaces, so with no decoration set the text
			' is exactly two spaces, which the string overload treats as unset; underline alone
			' gives " underline " with its surrounding spaces.
			setProperty((If(_style.Font.Overline, "overline", "")) + " " + (If(_style.Font.Underline, "underline", "")) + " " + (If(_style.Font.Strikeout, "line-through", "")), "text-decoration", cssCol)

			setProperty(_style.Font.Size, "font-size", cssCol)
		End Sub

		Private Shared Sub setProperty(ByVal c As Color, ByVal cssName As String, ByVal cssCol As CssStyleCollection)
			If c <> Color.Empty Then
				cssCol(cssName) = PreviewPaneStyle.colorToHTMLCode(c)
			Else
				cssCol.Remove(cssName)
			End If
		End Sub

		Private Shared Sub setProperty(ByVal c As String, ByVal cssName As String, ByVal cssCol As CssStyleCollection)
			If Not c.Equals("") AndAlso c <> "  " Then
				cssCol(cssName) = c
			Else
				cssCol.Remove(cssName)
			End If
		End Sub

		Private Shared Sub setProperty(ByVal c As BorderStyle, ByVal cssName As String, ByVal cssCol As CssStyleCollection)
			If c <> BorderStyle.NotSet Then
				cssCol(cssName) = c.ToString()
			Else
				cssCol.Remove(cssName)
			End If
		End Sub

		Private Shared Sub setProperty(ByVal c As FontUnit, ByVal cssName As String, ByVal cssCol As CssStyleCollection)
			If c.IsEmpty = False Then
				' A unit size gives value plus suffix; a named size gives the hyphenated keyword, for
				' example "X-Large".
				cssCol(cssName) = If(c.Type = FontSize.AsUnit, c.Unit.Value.ToString(CultureInfo.InvariantCulture) + unitTypeInCSS(c.Unit.Type), c.Type.ToString().Replace("X", "X-").Replace("-X", "X"))
			Else
				cssCol.Remove(cssName)
			End If
		End Sub

		Private Shared Sub setProperty(ByVal c As Unit, ByVal cssName As String, ByVal cssCol As CssStyleCollection)
			If c <> Unit.Empty Then
				' For example, a 1.5 point unit becomes 1.5pt with a period whatever the server
				' culture.
				cssCol(cssName) = c.Value.ToString(CultureInfo.InvariantCulture) + unitTypeInCSS(c.Type)
			Else
				cssCol.Remove(cssName)
			End If
		End Sub

		Private Shared Sub setProperty(ByVal c As String(), ByVal cssName As String, ByVal cssCol As CssStyleCollection)
			Dim temp As String = ""
			For i As Integer = 0 To c.Length - 1
				' Names are joined with commas and no spaces, so Arial and Verdana give
				' Arial,Verdana; an empty array leaves temp empty and removes the property.
				temp += c(i)
				If i < c.Length - 1 Then
					temp += ","

				End If
			Next
			If temp <> "" Then
				cssCol(cssName) = temp
			Else
				cssCol.Remove(cssName)
			End If
		End Sub
		Private Shared Function unitTypeInCSS(ByVal u As UnitType) As String
			If u = UnitType.Point Then
				Return "pt"
			ElseIf u = UnitType.Pixel Then
				Return "px"
			ElseIf u = UnitType.Percentage Then
				Return "%"
			ElseIf u = UnitType.Inch Then
				Return "in"
			ElseIf u = UnitType.Pica Then
				Return "pc"
			Else
				' Unit types other than pt, px, %, in and pc fall back to the enum name, for example "Em".
				Return u.ToString()
			End If
		End Function
	End Class
End Namespace

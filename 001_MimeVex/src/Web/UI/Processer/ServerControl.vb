Imports System.Text
Imports System.Web
Imports System.Drawing
Imports System.Web.UI

Namespace Web.UI.Processer

	''' <summary>
	''' An ancestor class for all the controls in this library which contains a 
	''' number of utility methods.
	''' </summary>
	Public MustInherit Class ServerControl
		Inherits System.Web.UI.Control

		''' <summary>The scripting start tag comment.</summary>
		Private Const SCRIPT_START As String = "<script type='text/javascript'><!--" & vbLf

		''' <summary>The scripting end tag comment.</summary>
		Private Const SCRIPT_END As String = vbLf & "//--></script>"

		''' <summary>Version constant.</summary>
		Private Const VERSION As String = "W2P2N"

		''' <summary>Indicates if this control has been created.</summary>
		Protected hasCreated As Boolean

		''' <summary>
		''' Indicates whether an attempt has been made to initalise the 
		''' component initailisation.
		''' </summary>
		Protected initError As String

		''' <summary>
		''' Indicates if the client browser is an ancient browser which cannot
		''' handle the great DHTML.
		''' </summary>
		Protected isAncient As Boolean

		''' <summary>Indicates if we are being rendered in designer or not.</summary>
		Protected isInDesigner As Boolean

		''' <summary>
		''' Indicates if the browser is Netscape version 4. Netscape 4 is the black
		''' sheep of the JavaScript world and does not have (so I've heard) support
		''' for updating content like the others. Forms pretty much behave by themselves.
		''' </summary>
		Protected isNS4 As Boolean

		''' <summary>
		''' Default constructor.
		''' </summary>
		Protected Sub New()
			' The flags are reset before checkBrowser runs, because it reads isInDesigner and only
			' ever sets flags to True.
			initError = String.Empty
			isNS4 = False
			isAncient = False
			hasCreated = False
			' No HttpContext is taken to mean design time. In that case browser detection is
			' skipped and every flag stays False.
			isInDesigner = (HttpContext.Current Is Nothing)
			checkBrowser()
		End Sub

		''' <summary>
		''' Checks the browser's capabilities to see if it handle DHTML.
		''' </summary>
		Private Sub checkBrowser()
			If Not isInDesigner Then
				Try
					Dim browser As HttpBrowserCapabilities = HttpContext.Current.Request.Browser
					' Without JavaScript the browser is ancient whatever its type.
					If Not browser.JavaScript Then
						' JavaScript is not enabled
						isAncient = True
					Else
						' Names are matched by substring on the upper-cased name. IE is tested
						' first, so a name that contains both IE and a later name counts as IE.
						Dim type As String = browser.Browser.ToUpper()
						Dim ver As Integer = browser.MajorVersion

						' Do a quick switch on the various types
						If type.IndexOf("IE") > -1 Then
							' IE <= 4 is ancient and cannot big it!
							If ver < 4 Then
								isAncient = True
							End If
						ElseIf type.IndexOf("NETSCAPE") > -1 Then
							' Net scape is an ancient of version < 4
							If ver < 4 Then
								isAncient = True
							ElseIf ver = 4 Then
								' Netscape 4 sets isNS4 only; isAncient stays False.
								isNS4 = True
							End If
						ElseIf type.IndexOf("OPERA") > -1 Then
							If ver < 7 Then
								isAncient = True
							End If
						ElseIf type.IndexOf("MOZILLA") > -1 Then
							' Just go with moz 5 for now.
							If ver < 5 Then
								isAncient = True
							End If
						Else
							' In doubt damn throw, but make it ancient, then we can always turn
							' it off if we don't want it.
							isAncient = True
						End If
					End If
				Catch err As Exception
					' Messages are appended with no separator. Flags set before the failure keep
					' their values.
					initError += err.Message
				End Try
			End If
		End Sub

		''' <summary>
		''' Encodes the boolean as a string.
		''' </summary>
		''' <param name="b">the boolen</param>
		''' <returns>the string reprsentation of the boolean</returns>
		Protected Function encodeBool(ByVal b As Boolean) As String
			' Lower case to match JavaScript literals.
			If Not b Then
				Return "false"
			Else
				Return "true"
			End If
		End Function

		''' <summary>
		''' Encodes the color as a string.
		''' </summary>
		''' <param name="color">the colour</param>
		''' <returns>the string reprsentation of the colour</returns>
		Protected Function encodeColor(ByVal color As Color) As String
			' An empty colour gives "" rather than black. Otherwise "x2" gives two lower-case
			' digits per component, e.g. "#00a0bb".
			If color.IsEmpty Then
				Return ""
			Else
				Dim sb As New StringBuilder()
				sb.Append("#")
				sb.Append(color.R.ToString("x2"))
				sb.Append(color.G.ToString("x2"))
				sb.Append(color.B.ToString("x2"))
				Return sb.ToString()
			End If
		End Function

		''' <summary>Escapes text for a quoted JavaScript string literal.</summary>
		Protected Function encodeJs(ByVal text As String) As String
			If text Is Nothing Then Return ""
			Return text.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("</", "<\/")
		End Function

		''' <summary>Writes a scripting block with the common style.</summary>
		''' <param name="writer">the HTML text writer</param>
		''' <param name="script">the script to write</param>
		Protected Sub writeScript(ByVal writer As HtmlTextWriter, ByVal script As String)
			' The script body sits between the HTML comment markers of SCRIPT_START and
			' SCRIPT_END.
			writer.Write(SCRIPT_START)
			writer.Write(script)
			writer.Write(SCRIPT_END)
		End Sub
	End Class
End Namespace

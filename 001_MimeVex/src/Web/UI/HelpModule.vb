' Keeps at most one help viewer window open at a time. It remembers the last location and size
' shown, using sentinel defaults.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.DesignTime
Imports System.Web
Imports System.Drawing
Imports System.Windows.Forms

Namespace Web.UI
Module HelpModule

	'Help viewer setting variables
	Friend c_helpLoc As Point = New Point(-1, -1)
	Friend c_helpSize As Size = New Size(0, 0)
	Private c_helpViewer As HelpViewer

	''' <summary>
	''' A viewer that is already open is closed first. The new one is owned by formId. It takes the
	''' stored size and location only when neither is still its sentinel, (-1,-1) or 0x0. Otherwise
	''' it is centered on formId.
	''' </summary>
	Friend Sub ShowHelp(ByVal topicName As String, ByRef formId As Form, Optional ByVal useDefaultLoc As Boolean = False)
		If Not IsNothing(c_helpViewer) Then
			c_helpViewer.Close()
			c_helpViewer = Nothing
		End If

		'Declare the help viewer object
		c_helpViewer = New HelpViewer(topicName)


		formId.AddOwnedForm(CType(c_helpViewer, Form))

		'Position the help viewer window
		If Not c_helpLoc.Equals(New Point(-1, -1)) AndAlso Not c_helpSize.Equals(New Size(0, 0)) Then
			c_helpViewer.Size = c_helpSize
			c_helpViewer.Location = c_helpLoc
		Else
			c_helpViewer.CenterForm(formId, useDefaultLoc)
		End If

		'show the help window
		c_helpViewer.Show()

	End Sub
End Module
End Namespace

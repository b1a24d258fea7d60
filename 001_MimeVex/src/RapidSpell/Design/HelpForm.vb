Namespace RapidSpell.Design
	Friend Class HelpForm

		Public Sub New()
			'
			' Required for Windows Form Designer support
			'
			InitializeComponent()
		End Sub

		''' <summary>
		''' Attached to Load in InitializeComponent; it does nothing.
		''' </summary>
		Private Sub RSWIHelpForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)

		End Sub
	End Class
End Namespace

Namespace Win.UI.SizeLib
''' <summary>
''' Shown as a license warning; the Ok button is also the form's accept button.
''' </summary>
Friend Class FrmAbout

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Private Sub linkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
		Try
			' The link label's own text is passed to the shell, and any failure to start it is
			' ignored.
			System.Diagnostics.Process.Start(Me.linkLabel1.Text)
		Catch
		End Try
	End Sub
End Class
End Namespace

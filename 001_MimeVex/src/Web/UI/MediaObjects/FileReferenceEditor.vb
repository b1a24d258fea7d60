' Modal Windows Forms editor for one file-reference string, held in FileRefText and exposed
' through FileReference. The Browse button opens a file dialog that starts in the current
' reference's folder. The text box's Validating handler records any format error in
' ErrorProvider1, and the OK handler reads that error text back to decide whether to close with OK
' or show a warning. The second constructor sets the labels for the property being edited.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms

Namespace Web.UI.MediaObjects

	Public Class FileReferenceEditor

		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'If you add custom code after the call to InitializeComponent, place it here.

		End Sub

		Public Sub New(ByVal propName As String, Optional ByVal relativeToWhat As String = Nothing)
			MyBase.new()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'If you add custom code after the call to InitializeComponent, place it here.

			NoteLabel.Text = "Note: The path and file must be either a complete URL (an http address) or be relative to " & relativeToWhat	 & "."
			' In VB a Nothing string compares equal to "", so both fall back to the default label.
			If propName <> "" Then
				PropLabel.Text = propName
			Else
				PropLabel.Text = "File Reference"
			End If
		End Sub

		Private Sub BrowseBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseBtn.Click
			Dim dirName As String 
			Dim tmpFileRef As String = FileReference
			Using dlg As New OpenFileDialog()

			Try
				' FileInfo throws on an empty or malformed path, which sends the dialog to the
				' current directory instead.
				Dim fileInfo As New FileInfo(tmpFileRef)
				dirName = fileInfo.DirectoryName
			Catch
				dirName = Directory.GetCurrentDirectory()
			End Try
			With dlg
				.InitialDirectory = dirName
				.Filter = FilterList
				' FilterIndex is 1-based, so 2 preselects the second pair in FilterList, which is
				' the image files filter by default.
				.FilterIndex = 2
				.Title = "Select File"
				If (.ShowDialog() = DialogResult.OK) Then
					FileReference = .FileName
					FileRefText.Focus()
				End If
			End With
			End Using
		End Sub

		Private Sub CancelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
			Me.DialogResult = DialogResult.Cancel
			Me.Close()
		End Sub

		Private Sub FileReferenceEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
			If e.KeyCode = Keys.F1 Then
				ShowHelp("File Reference Editor", Me, True)
			End If
		End Sub

		Private Sub FileRefText_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles FileRefText.Validating
			Dim txt As String = FileRefText.Text
			With ErrorProvider1
				' A colon is accepted only as part of a leading "http:"; "images/a.png" passes
				' while "C:\a.png" is flagged.
				If txt = "" OrElse txt.IndexOf("http:") = 0 OrElse txt.IndexOf(":") = -1 Then
					.SetError(FileRefText, "")
				Else
					.SetError(FileRefText, "The file reference must be either empty, an http address, or a relative path and file.")
				End If
			End With
		End Sub

		Private Sub HelpBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpBtn.Click
			ShowHelp("File Reference Editor", Me, True)
		End Sub

		Private Sub OkBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkBtn.Click
			' Depends on the Validating handler having run; any non-empty error text keeps the
			' form open.
			If ErrorProvider1.GetError(FileRefText) = "" Then
				Me.DialogResult = DialogResult.OK
				Me.Close()
			Else
				Const msg As String = "Invalid property value. This value must be either empty, an http address, or a relative path and file."
				System.Windows.Forms.MessageBox.Show(msg, "Invalid Property Value", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Warning)
			End If
		End Sub

		Public Property FileReference() As String
			Get
				Return FileRefText.Text
			End Get
			Set(ByVal Value As String)
				FileRefText.Text = Value
			End Set
		End Property
		''' <summary>
		''' Pairs of display text and pattern, separated by "|", in the format OpenFileDialog.Filter
		''' expects.
		''' </summary>
		Private c_FilterList As String = "All files (*.*)|*.*|Image files (*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.ico;*.emf;*.wmf)|*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.ico;*.emf;*.wmf|Bitmap files (*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.ico)|*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.ico|Metafiles (*.emf;*.wmf)|*.emf;*.wmf"
		Public Property FilterList() As String
			Get
				Return c_FilterList
			End Get
			Set(ByVal Value As String)
				c_FilterList = Value
			End Set
		End Property
		Private c_RelativeToString As String = "the application"
	End Class

End Namespace

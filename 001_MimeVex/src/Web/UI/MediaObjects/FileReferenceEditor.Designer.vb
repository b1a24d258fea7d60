Namespace Web.UI.MediaObjects

	Partial Class FileReferenceEditor
		Inherits System.Windows.Forms.Form

		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.OkBtn = New System.Windows.Forms.Button()
			Me.CancelBtn = New System.Windows.Forms.Button()
			Me.PropLabel = New System.Windows.Forms.Label()
			Me.FileRefText = New System.Windows.Forms.TextBox()
			Me.BrowseBtn = New System.Windows.Forms.Button()
			Me.NoteLabel = New System.Windows.Forms.Label()
			Me.HelpBtn = New System.Windows.Forms.Button()
			Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider()
			Me.SuspendLayout()
			'
			'OkBtn
			'
			Me.OkBtn.Location = New System.Drawing.Point(299, 112)
			Me.OkBtn.Name = "OkBtn"
			Me.OkBtn.TabIndex = 3
			Me.OkBtn.Text = "OK"
			'
			'CancelBtn
			'
			Me.CancelBtn.Location = New System.Drawing.Point(381, 112)
			Me.CancelBtn.Name = "CancelBtn"
			Me.CancelBtn.TabIndex = 4
			Me.CancelBtn.Text = "Cancel"
			'
			'PropLabel
			'
			Me.PropLabel.Location = New System.Drawing.Point(7, 6)
			Me.PropLabel.Name = "PropLabel"
			Me.PropLabel.Size = New System.Drawing.Size(353, 16)
			Me.PropLabel.TabIndex = 2
			Me.PropLabel.Text = "File Reference"
			'
			'FileRefText
			'
			Me.FileRefText.Location = New System.Drawing.Point(7, 24)
			Me.FileRefText.Multiline = True
			Me.FileRefText.Name = "FileRefText"
			Me.FileRefText.Size = New System.Drawing.Size(449, 40)
			Me.FileRefText.TabIndex = 0
			Me.FileRefText.Text = ""
			'
			'BrowseBtn
			'
			Me.BrowseBtn.Location = New System.Drawing.Point(381, 72)
			Me.BrowseBtn.Name = "BrowseBtn"
			Me.BrowseBtn.TabIndex = 1
			Me.BrowseBtn.Text = "Browse..."
			'
			'NoteLabel
			'
			Me.NoteLabel.Location = New System.Drawing.Point(7, 72)
			Me.NoteLabel.Name = "NoteLabel"
			Me.NoteLabel.Size = New System.Drawing.Size(369, 32)
			Me.NoteLabel.TabIndex = 5
			Me.NoteLabel.Text = "Note: The path and file must be either a complete URL (an http address) or be rel" & _
			"ative to your application."
			'
			'HelpBtn
			'
			Me.HelpBtn.Location = New System.Drawing.Point(7, 112)
			Me.HelpBtn.Name = "HelpBtn"
			Me.HelpBtn.TabIndex = 2
			Me.HelpBtn.Text = "Help"
			'
			'ErrorProvider1
			'
			Me.ErrorProvider1.DataMember = Nothing
			'
			'FileReferenceEditor
			'
			Me.AcceptButton = Me.OkBtn
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(472, 143)
			Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.HelpBtn, Me.NoteLabel, Me.BrowseBtn, Me.FileRefText, Me.PropLabel, Me.CancelBtn, Me.OkBtn})
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.KeyPreview = True
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "FileReferenceEditor"
			Me.Text = "File Reference Editor"
			Me.ResumeLayout(False)

		End Sub

		Friend WithEvents BrowseBtn As System.Windows.Forms.Button
		Friend WithEvents CancelBtn As System.Windows.Forms.Button
		Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
		Friend WithEvents FileRefText As System.Windows.Forms.TextBox
		Friend WithEvents HelpBtn As System.Windows.Forms.Button
		Friend WithEvents NoteLabel As System.Windows.Forms.Label
		Friend WithEvents OkBtn As System.Windows.Forms.Button
		Friend WithEvents PropLabel As System.Windows.Forms.Label
	End Class

End Namespace

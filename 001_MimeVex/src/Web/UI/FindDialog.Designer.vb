Option Strict Off
Option Explicit On
Namespace Web.UI
Partial Class FindDialog
#Region "Windows Form Designer generated code "
	Inherits System.Windows.Forms.Form
	Friend WithEvents CloseBtn As System.Windows.Forms.Button
	Friend WithEvents FindNextBtn As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents MatchCaseBtn As System.Windows.Forms.CheckBox
	Friend WithEvents SearchText As System.Windows.Forms.TextBox
	Friend WithEvents SearchUpBtn As System.Windows.Forms.CheckBox
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents WholeWordBtn As System.Windows.Forms.CheckBox
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

    'Clean up any resources being used.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
	
	'NOTE: The procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Me.Label1 = New System.Windows.Forms.Label
    Me.SearchText = New System.Windows.Forms.TextBox
    Me.CloseBtn = New System.Windows.Forms.Button
    Me.FindNextBtn = New System.Windows.Forms.Button
    Me.MatchCaseBtn = New System.Windows.Forms.CheckBox
    Me.WholeWordBtn = New System.Windows.Forms.CheckBox
    Me.SearchUpBtn = New System.Windows.Forms.CheckBox
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(8, 10)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(64, 16)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Find what:"
    '
    'SearchText
    '
    Me.SearchText.Location = New System.Drawing.Point(64, 8)
    Me.SearchText.Name = "SearchText"
    Me.SearchText.Size = New System.Drawing.Size(352, 20)
    Me.SearchText.TabIndex = 0
    Me.SearchText.Text = ""
    Me.ToolTip1.SetToolTip(Me.SearchText, "The word or phrase to find")
    '
    'CloseBtn
    '
    Me.CloseBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.CloseBtn.Location = New System.Drawing.Point(352, 82)
    Me.CloseBtn.Name = "CloseBtn"
    Me.CloseBtn.Size = New System.Drawing.Size(64, 24)
    Me.CloseBtn.TabIndex = 5
    Me.CloseBtn.Text = "Close"
    '
    'FindNextBtn
    '
    Me.FindNextBtn.Enabled = False
    Me.FindNextBtn.Location = New System.Drawing.Point(352, 36)
    Me.FindNextBtn.Name = "FindNextBtn"
    Me.FindNextBtn.Size = New System.Drawing.Size(64, 24)
    Me.FindNextBtn.TabIndex = 4
    Me.FindNextBtn.Text = "Find Next"
    Me.ToolTip1.SetToolTip(Me.FindNextBtn, "Click to find the next match")
    '
    'MatchCaseBtn
    '
    Me.MatchCaseBtn.Location = New System.Drawing.Point(8, 36)
    Me.MatchCaseBtn.Name = "MatchCaseBtn"
    Me.MatchCaseBtn.TabIndex = 1
    Me.MatchCaseBtn.Text = "Match Case"
    Me.ToolTip1.SetToolTip(Me.MatchCaseBtn, "Check to only find if case matches")
    '
    'WholeWordBtn
    '
    Me.WholeWordBtn.Location = New System.Drawing.Point(8, 59)
    Me.WholeWordBtn.Name = "WholeWordBtn"
    Me.WholeWordBtn.TabIndex = 2
    Me.WholeWordBtn.Text = "Whole Word"
    Me.ToolTip1.SetToolTip(Me.WholeWordBtn, "Check to only find if case matches")
    '
    'SearchUpBtn
    '
    Me.SearchUpBtn.Location = New System.Drawing.Point(8, 82)
    Me.SearchUpBtn.Name = "SearchUpBtn"
    Me.SearchUpBtn.TabIndex = 3
    Me.SearchUpBtn.Text = "Search Up"
    Me.ToolTip1.SetToolTip(Me.SearchUpBtn, "Check to search up instead of down")
    '
    'FindDialog
    '
    Me.AcceptButton = Me.FindNextBtn
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(424, 111)
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.SearchUpBtn, Me.WholeWordBtn, Me.MatchCaseBtn, Me.FindNextBtn, Me.CloseBtn, Me.SearchText, Me.Label1})
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FindDialog"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "Find"
    Me.ResumeLayout(False)

  End Sub
#End Region
End Class
End Namespace

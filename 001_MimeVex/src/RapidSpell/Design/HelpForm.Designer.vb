Namespace RapidSpell.Design
	Partial Class HelpForm
		Inherits System.Windows.Forms.Form

		Private textBox1 As System.Windows.Forms.Label
		''' <summary>
		''' Required designer variable.
		''' </summary>
		Private components As System.ComponentModel.Container = Nothing

		''' <summary>
		''' Clean up any resources being used.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If components IsNot Nothing Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

#Region "Windows Form Designer generated code"
		''' <summary>
		''' Required method for Designer support - do not modify
		''' the contents of this method with the code editor.
		''' </summary>
		Private Sub InitializeComponent()
			Me.textBox1 = New System.Windows.Forms.Label()
			Me.SuspendLayout()
			' 
			' textBox1
			' 
			Me.textBox1.BackColor = System.Drawing.Color.White
			Me.textBox1.Dock = System.Windows.Forms.DockStyle.Fill
			Me.textBox1.Name = "textBox1"
			Me.textBox1.Size = New System.Drawing.Size(450, 271)
			Me.textBox1.TabIndex = 0
			Me.textBox1.Text = "To spell check multiple text boxes with one button. " & vbCrLf & vbCrLf & "RapidSpellWebMultiple fir" & _
				"es each RapidSpellWebLauncher/RapidSpellWInline in it's collection in successio" & _
				"n, creating the effect of multiple checking with one button. " & vbCrLf & "1) Add a RapidS" & _
				"pellWebLauncher/RapidSpellWInline Control for every text box to be spell checked" & _
				"." & vbCrLf & "2) In each RapidSpellWebLauncher/RapidSpellWInline set the properties as re" & _
				"quired (eg. dictionary, appearance etc. - it may be quickest to set up one Rapid" & _
				"SpellWebLauncher/RapidSpellWInline, and then duplicate it for each text box)." & vbCrLf & _
				"3) Set the LaunchersToStart property in this Control to the RapidSpellWebLaunche" & _
				"rs/RapidSpellWInlines that you wish to be called consecutively when the button i" & _
				"s pressed, they will be called in the same order as they appear in LaunchersToSt" & _
				"art."
			' 
			' Form1
			' 
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(292, 271)
			Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.textBox1})
			Me.Name = "Form1"
			Me.Text = "How to use RapidSpellWebMultiple"
			Me.ResumeLayout(False)
			AddHandler Me.Load, AddressOf Me.RSWIHelpForm_Load

		End Sub
#End Region
	End Class
End Namespace

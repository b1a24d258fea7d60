Namespace Win.UI.SizeLib
Partial Class FrmAbout
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.Container = New System.ComponentModel.Container()

	Private BtnOk As System.Windows.Forms.Button
	Private label1 As System.Windows.Forms.Label
	Private label2 As System.Windows.Forms.Label
	Private label3 As System.Windows.Forms.Label
	Private linkLabel1 As System.Windows.Forms.LinkLabel
	Private pictureBox1 As System.Windows.Forms.PictureBox

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.pictureBox1 = New System.Windows.Forms.PictureBox
		Me.label1 = New System.Windows.Forms.Label
		Me.label2 = New System.Windows.Forms.Label
		Me.label3 = New System.Windows.Forms.Label
		Me.linkLabel1 = New System.Windows.Forms.LinkLabel
		Me.BtnOk = New System.Windows.Forms.Button
		CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'pictureBox1
		'
		Me.pictureBox1.BackColor = System.Drawing.Color.White
		Me.pictureBox1.Location = New System.Drawing.Point(10, 17)
		Me.pictureBox1.Name = "pictureBox1"
		Me.pictureBox1.Size = New System.Drawing.Size(215, 86)
		Me.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pictureBox1.TabIndex = 9
		Me.pictureBox1.TabStop = False
		'
		'label1
		'
		Me.label1.Location = New System.Drawing.Point(278, 26)
		Me.label1.Name = "label1"
		Me.label1.Size = New System.Drawing.Size(279, 34)
		Me.label1.TabIndex = 10
		Me.label1.Text = "This application is built using an unlicensed copy of Draterio! SizeLib.Net v3.0."
		'
		'label2
		'
		Me.label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.label2.Location = New System.Drawing.Point(10, 121)
		Me.label2.Name = "label2"
		Me.label2.Size = New System.Drawing.Size(556, 1)
		Me.label2.TabIndex = 11
		'
		'label3
		'
		Me.label3.Location = New System.Drawing.Point(278, 69)
		Me.label3.Name = "label3"
		Me.label3.Size = New System.Drawing.Size(125, 17)
		Me.label3.TabIndex = 12
		Me.label3.Text = "Please visit us at :"
		'
		'linkLabel1
		'
		Me.linkLabel1.Location = New System.Drawing.Point(278, 86)
		Me.linkLabel1.Name = "linkLabel1"
		Me.linkLabel1.Size = New System.Drawing.Size(279, 17)
		Me.linkLabel1.TabIndex = 13
		Me.linkLabel1.TabStop = True
		Me.linkLabel1.Text = "Http://www.vendor.example"
		AddHandler Me.linkLabel1.LinkClicked, New System.Windows.Forms.LinkLabelLinkClickedEventHandler(AddressOf Me.linkLabel1_LinkClicked)
		'
		'BtnOk
		'
		Me.BtnOk.BackColor = System.Drawing.SystemColors.Control
		Me.BtnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.BtnOk.Location = New System.Drawing.Point(461, 129)
		Me.BtnOk.Name = "BtnOk"
		Me.BtnOk.Size = New System.Drawing.Size(105, 26)
		Me.BtnOk.TabIndex = 14
		Me.BtnOk.Text = "Ok"
		Me.BtnOk.UseVisualStyleBackColor = False
		'
		'FrmAbout
		'
		Me.AcceptButton = Me.BtnOk
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
		Me.BackColor = System.Drawing.Color.White
		Me.ClientSize = New System.Drawing.Size(580, 164)
		Me.Controls.Add(Me.BtnOk)
		Me.Controls.Add(Me.linkLabel1)
		Me.Controls.Add(Me.label3)
		Me.Controls.Add(Me.label2)
		Me.Controls.Add(Me.label1)
		Me.Controls.Add(Me.pictureBox1)
		Me.Name = "FrmAbout"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "License Warning!"
		CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
End Namespace

Namespace Web.UI.MediaObjects

    Partial Class WebPlayerDesigner
        Inherits System.Windows.Forms.Form

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        Private Function AddLabel(ByVal text As String, ByVal y As Integer) As System.Windows.Forms.Label
            Dim l As New System.Windows.Forms.Label()
            l.Text = text
            l.Location = New System.Drawing.Point(8, y + 3)
            l.Size = New System.Drawing.Size(110, 16)
            Me.Controls.Add(l)
            Return l
        End Function

        Private Function AddCheck(ByVal text As String, ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.CheckBox
            Dim c As New System.Windows.Forms.CheckBox()
            c.Text = text
            c.Location = New System.Drawing.Point(x, y)
            c.Size = New System.Drawing.Size(150, 20)
            Me.Controls.Add(c)
            Return c
        End Function

        Private Function AddList(ByVal y As Integer) As System.Windows.Forms.ComboBox
            Dim c As New System.Windows.Forms.ComboBox()
            c.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            c.Location = New System.Drawing.Point(120, y)
            c.Size = New System.Drawing.Size(220, 21)
            Me.Controls.Add(c)
            Return c
        End Function

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.SuspendLayout()
            AddLabel("Player type", 8)
            Me.PlayerTypeList = AddList(8)
            AddLabel("Player version", 36)
            Me.PlayerVersionList = AddList(36)
            AddLabel("Media URL", 64)
            Me.MediaUrlText = New System.Windows.Forms.TextBox()
            Me.MediaUrlText.Location = New System.Drawing.Point(120, 64)
            Me.MediaUrlText.Size = New System.Drawing.Size(220, 20)
            AddLabel("Display text", 92)
            Me.DisplayTextText = New System.Windows.Forms.TextBox()
            Me.DisplayTextText.Location = New System.Drawing.Point(120, 92)
            Me.DisplayTextText.Size = New System.Drawing.Size(220, 20)
            AddLabel("Display text mode", 120)
            Me.DisplayTextModeList = AddList(120)
            AddLabel("Width x height", 148)
            Me.WidthBox = New System.Windows.Forms.NumericUpDown()
            Me.WidthBox.Maximum = 4000
            Me.WidthBox.Location = New System.Drawing.Point(120, 148)
            Me.WidthBox.Size = New System.Drawing.Size(80, 20)
            Me.HeightBox = New System.Windows.Forms.NumericUpDown()
            Me.HeightBox.Maximum = 4000
            Me.HeightBox.Location = New System.Drawing.Point(210, 148)
            Me.HeightBox.Size = New System.Drawing.Size(80, 20)
            AddLabel("Background", 176)
            Me.ColorPanel = New System.Windows.Forms.Panel()
            Me.ColorPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.ColorPanel.Location = New System.Drawing.Point(120, 176)
            Me.ColorPanel.Size = New System.Drawing.Size(40, 20)
            Me.ColorBtn = New System.Windows.Forms.Button()
            Me.ColorBtn.Text = "..."
            Me.ColorBtn.Location = New System.Drawing.Point(170, 175)
            Me.ColorBtn.Size = New System.Drawing.Size(30, 22)
            AddLabel("Volume", 204)
            Me.VolumeBar = New System.Windows.Forms.TrackBar()
            Me.VolumeBar.Minimum = 0
            Me.VolumeBar.Maximum = 100
            Me.VolumeBar.TickFrequency = 10
            Me.VolumeBar.Location = New System.Drawing.Point(120, 200)
            Me.VolumeBar.Size = New System.Drawing.Size(220, 40)
            Me.AutoStartCheck = AddCheck("Auto start", 8, 244)
            Me.WillLoopCheck = AddCheck("Loop", 180, 244)
            Me.HasLogoCheck = AddCheck("Show logo", 8, 268)
            Me.StretchToFitCheck = AddCheck("Stretch to fit", 180, 268)
            Me.HasMenuCheck = AddCheck("Context menu", 8, 292)
            Me.ShowControlsCheck = AddCheck("Show controls", 180, 292)
            Me.ShowDisplayScreenCheck = AddCheck("Show display screen", 8, 316)
            Me.OkBtn = New System.Windows.Forms.Button()
            Me.OkBtn.Text = "OK"
            Me.OkBtn.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.OkBtn.Location = New System.Drawing.Point(184, 348)
            Me.CancelBtn = New System.Windows.Forms.Button()
            Me.CancelBtn.Text = "Cancel"
            Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.CancelBtn.Location = New System.Drawing.Point(266, 348)
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.MediaUrlText, Me.DisplayTextText, Me.WidthBox, Me.HeightBox, Me.ColorPanel, Me.ColorBtn, Me.VolumeBar, Me.OkBtn, Me.CancelBtn})
            Me.AcceptButton = Me.OkBtn
            Me.CancelButton = Me.CancelBtn
            Me.ClientSize = New System.Drawing.Size(350, 380)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "WebPlayerDesigner"
            Me.Text = "Web Player"
            Me.ResumeLayout(False)
        End Sub

        Friend WithEvents PlayerTypeList As System.Windows.Forms.ComboBox
        Friend WithEvents PlayerVersionList As System.Windows.Forms.ComboBox
        Friend WithEvents DisplayTextModeList As System.Windows.Forms.ComboBox
        Friend WithEvents MediaUrlText As System.Windows.Forms.TextBox
        Friend WithEvents DisplayTextText As System.Windows.Forms.TextBox
        Friend WithEvents WidthBox As System.Windows.Forms.NumericUpDown
        Friend WithEvents HeightBox As System.Windows.Forms.NumericUpDown
        Friend WithEvents ColorPanel As System.Windows.Forms.Panel
        Friend WithEvents ColorBtn As System.Windows.Forms.Button
        Friend WithEvents VolumeBar As System.Windows.Forms.TrackBar
        Friend WithEvents AutoStartCheck As System.Windows.Forms.CheckBox
        Friend WithEvents WillLoopCheck As System.Windows.Forms.CheckBox
        Friend WithEvents HasLogoCheck As System.Windows.Forms.CheckBox
        Friend WithEvents StretchToFitCheck As System.Windows.Forms.CheckBox
        Friend WithEvents HasMenuCheck As System.Windows.Forms.CheckBox
        Friend WithEvents ShowControlsCheck As System.Windows.Forms.CheckBox
        Friend WithEvents ShowDisplayScreenCheck As System.Windows.Forms.CheckBox
        Friend WithEvents OkBtn As System.Windows.Forms.Button
        Friend WithEvents CancelBtn As System.Windows.Forms.Button
    End Class
End Namespace

Namespace RapidSpell.Design
    Partial Friend Class RapidSpellWebLauncherCollectionEditorControl
        Inherits System.Windows.Forms.UserControl

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.Container = Nothing
        Private label1 As System.Windows.Forms.Label
        Private label2 As System.Windows.Forms.Label
        Private availableList As System.Windows.Forms.ListBox
        Private addButton As System.Windows.Forms.Button
        Private removeButton As System.Windows.Forms.Button
        Private okButton As System.Windows.Forms.Button
        Private cancelButton As System.Windows.Forms.Button
        Private usedList As System.Windows.Forms.ListBox
        Private manualTextBox As System.Windows.Forms.TextBox
        Private helpButton As System.Windows.Forms.Button

        Private Sub InitializeComponent()
            Me.label1 = New System.Windows.Forms.Label
            Me.label2 = New System.Windows.Forms.Label
            Me.availableList = New System.Windows.Forms.ListBox
            Me.addButton = New System.Windows.Forms.Button
            Me.removeButton = New System.Windows.Forms.Button
            Me.okButton = New System.Windows.Forms.Button
            Me.cancelButton = New System.Windows.Forms.Button
            Me.usedList = New System.Windows.Forms.ListBox
            Me.manualTextBox = New System.Windows.Forms.TextBox
            Me.helpButton = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'label1
            '
            Me.label1.Location = New System.Drawing.Point(8, 8)
            Me.label1.Name = "label1"
            Me.label1.Size = New System.Drawing.Size(112, 23)
            Me.label1.TabIndex = 0
            Me.label1.Text = "Available Launchers"
            '
            'label2
            '
            Me.label2.Location = New System.Drawing.Point(248, 8)
            Me.label2.Name = "label2"
            Me.label2.Size = New System.Drawing.Size(136, 23)
            Me.label2.TabIndex = 1
            Me.label2.Text = "Launchers To Be Started"
            '
            'availableList
            '
            Me.availableList.Location = New System.Drawing.Point(8, 32)
            Me.availableList.Name = "availableList"
            Me.availableList.Size = New System.Drawing.Size(176, 134)
            Me.availableList.TabIndex = 2
            '
            'addButton
            '
            Me.addButton.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.addButton.Location = New System.Drawing.Point(200, 56)
            Me.addButton.Name = "addButton"
            Me.addButton.Size = New System.Drawing.Size(32, 23)
            Me.addButton.TabIndex = 4
            Me.addButton.Text = ">"
            '
            'removeButton
            '
            Me.removeButton.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.removeButton.Location = New System.Drawing.Point(200, 112)
            Me.removeButton.Name = "removeButton"
            Me.removeButton.Size = New System.Drawing.Size(32, 23)
            Me.removeButton.TabIndex = 5
            Me.removeButton.Text = "<"
            '
            'okButton
            '
            Me.okButton.Location = New System.Drawing.Point(248, 176)
            Me.okButton.Name = "okButton"
            Me.okButton.Size = New System.Drawing.Size(48, 23)
            Me.okButton.TabIndex = 6
            Me.okButton.Text = "OK"
            '
            'cancelButton
            '
            Me.cancelButton.Location = New System.Drawing.Point(312, 176)
            Me.cancelButton.Name = "cancelButton"
            Me.cancelButton.Size = New System.Drawing.Size(48, 23)
            Me.cancelButton.TabIndex = 7
            Me.cancelButton.Text = "Cancel"
            '
            'usedList
            '
            Me.usedList.Location = New System.Drawing.Point(248, 32)
            Me.usedList.Name = "usedList"
            Me.usedList.Size = New System.Drawing.Size(176, 134)
            Me.usedList.TabIndex = 8
            '
            'manualTextBox
            '
            Me.manualTextBox.Location = New System.Drawing.Point(8, 176)
            Me.manualTextBox.Name = "manualTextBox"
            Me.manualTextBox.Size = New System.Drawing.Size(176, 20)
            Me.manualTextBox.TabIndex = 9
            Me.manualTextBox.Text = ""
            '
            'helpButton
            '
            Me.helpButton.Location = New System.Drawing.Point(376, 176)
            Me.helpButton.Name = "helpButton"
            Me.helpButton.Size = New System.Drawing.Size(48, 23)
            Me.helpButton.TabIndex = 10
            Me.helpButton.Text = "Help"
            '
            'RapidSpellWebLauncherCollectionEditorControl
            '
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.helpButton, Me.manualTextBox, Me.usedList, Me.cancelButton, Me.okButton, Me.removeButton, Me.addButton, Me.availableList, Me.label2, Me.label1})
            Me.Name = "RapidSpellWebLauncherCollectionEditorControl"
            Me.Size = New System.Drawing.Size(448, 240)
            Me.ResumeLayout(False)

            AddHandler okButton.Click, AddressOf okButton_Click
            AddHandler addButton.Click, AddressOf addButton_Click
            AddHandler removeButton.Click, AddressOf removeButton_Click
            AddHandler cancelButton.Click, AddressOf cancelButton_Click
            AddHandler helpButton.Click, AddressOf helpButton_Click
            AddHandler manualTextBox.Enter, AddressOf manualTextBox_Enter

        End Sub
    End Class
End Namespace

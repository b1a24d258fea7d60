Namespace RapidSpell.Design
Partial Class RSWIHelpForm
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.Container = Nothing

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private textBox1 As System.Windows.Forms.Label

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer. 
    ' Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.textBox1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'textBox1
        '
        Me.textBox1.BackColor = System.Drawing.Color.White
        Me.textBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.textBox1.Name = "textBox1"
        Me.textBox1.Size = New System.Drawing.Size(450, 271)
        Me.textBox1.TabIndex = 0
        Me.textBox1.Text = "To spell check a text box. " & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "The RapidSpellWInline co" & _
            "ntrol should be added to the main form with the text box, this renders a button " & _
            "which launches the spell checker when clicked, this control's properties set the" & _
            " behavior of the spell checker." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "The RapidSpellWInlineHelper control should be added to a new form," & _
            " this is used through 'Ajax' to perform the spell checking." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "Two properties" & _
            " must be set, in RapidSpellWInline;" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "TextComponentID (which is the ID of the text box control) a" & _
            "nd" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "RapidSpellWInlineHelperPage (the URL of the form containing the RapidSpell" & _
            "WInlineHelper Control)." & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "Note: If the text box control to " & _
            "be checked is a 'Html' or 'Rich' text box then the TextComponentInterface proper" & _
            "ty should be set and IgnoreXML should be set to true."
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(380, 271)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.textBox1})
        Me.Name = "Form1"
        Me.Text = "How to use RapidSpell Web Inline"
        Me.ResumeLayout(False)
        AddHandler Me.Load, AddressOf Me.RSWIHelpForm_Load

    End Sub

#End Region
End Class
End Namespace

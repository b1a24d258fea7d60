Namespace RapidSpell.Design
    ''' <summary>
    ''' Help window explaining how to set up the launcher and the checker page; its text is fixed.
    ''' </summary>
    Friend Class RSWLHelpForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Builds a fixed-size window whose only content is a white label filling the whole client
        ''' area with the setup instructions. Everything is set in the constructor, between
        ''' SuspendLayout and ResumeLayout.
        ''' </summary>
        Private textBox1 As System.Windows.Forms.Label

        Public Sub New()
            Me.textBox1 = New System.Windows.Forms.Label
            ' Holds back layout while the label and form are configured, so the form is laid out
            ' once when ResumeLayout runs.
            Me.SuspendLayout()
            Me.textBox1.BackColor = System.Drawing.Color.White
            ' Fill makes the label cover the whole 380 by 271 client area, so long lines wrap
            ' inside it.
            Me.textBox1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.textBox1.Name = "textBox1"
            Me.textBox1.Text = "To spell check a text box." & vbCrLf & vbCrLf & _
                "The RapidSpellWebLauncher control should be added to the form with the text box; it renders a button " & _
                "which opens the spell checker, and its properties set the behavior of the spell checker." & vbCrLf & _
                "The RapidSpellWeb control should be added to a new page (without a server form); it shows the " & _
                "spell checker dialog." & vbCrLf & vbCrLf & "Two properties must be set in RapidSpellWebLauncher;" & vbCrLf & _
                "TextComponentName (the ID of the text box control) and" & vbCrLf & _
                "RapidSpellWebPage (the URL of the page containing the RapidSpellWeb control)."
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(380, 271)
            Me.Controls.Add(Me.textBox1)
            Me.Name = "RSWLHelpForm"
            Me.Text = "How to use RapidSpell Web"
            ' False applies the pending layout without forcing an immediate layout pass.
            Me.ResumeLayout(False)
        End Sub
    End Class
End Namespace

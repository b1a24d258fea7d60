' Find dialog that edits the search text and options stored on HelpViewer, then asks its owner to
' run the search. On load it copies HelpViewer.SearchFlags and SearchString into the check boxes
' and text box. Find Next builds new flags from the check boxes, stores them and the text back on
' HelpViewer, and raises DialogFindNext. The dialog never searches itself, so a handler of that
' event must read HelpViewer's values.
Option Strict Off
Option Explicit On

Namespace Web.UI
Partial Public Class FindDialog

    Friend Event DialogFindNext(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Friend Sub CenterForm(ByVal parentForm As System.Windows.Forms.Form)
        ' Example: a parent at Left 100 and Width 800 with a dialog Width of 300 gives 100 + 400 -
        ' 150 = 350, which lines up both centres.
        Me.Left = CInt(parentForm.Left + (parentForm.Width() / 2) - (Me.Width / 2))
        Me.Top = CInt(parentForm.Top + (parentForm.Height() / 2) - (Me.Height / 2))
    End Sub

    Private Sub CloseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseBtn.Click
        Me.Close()
    End Sub

    Private Sub FindDialog_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Owner must be set when the dialog is shown, because closing moves focus back to it.
        Owner.Focus()
    End Sub

    Private Sub FindDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim currFlags As System.Windows.Forms.RichTextBoxFinds = HelpViewer.SearchFlags

        ' The mask keeps only one flag bit, so any result above None means that option is on.
        MatchCaseBtn.Checked = (currFlags And System.Windows.Forms.RichTextBoxFinds.MatchCase) > System.Windows.Forms.RichTextBoxFinds.None
        WholeWordBtn.Checked = (currFlags And System.Windows.Forms.RichTextBoxFinds.WholeWord) > System.Windows.Forms.RichTextBoxFinds.None
        SearchUpBtn.Checked = (currFlags And System.Windows.Forms.RichTextBoxFinds.Reverse) > System.Windows.Forms.RichTextBoxFinds.None
        SearchText.Text = HelpViewer.SearchString
    End Sub

    Private Sub FindNextBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindNextBtn.Click
        Dim flags As System.Windows.Forms.RichTextBoxFinds = System.Windows.Forms.RichTextBoxFinds.None

        If MatchCaseBtn.Checked Then flags = flags Or System.Windows.Forms.RichTextBoxFinds.MatchCase
        If WholeWordBtn.Checked Then flags = flags Or System.Windows.Forms.RichTextBoxFinds.WholeWord
        If SearchUpBtn.Checked Then flags = flags Or System.Windows.Forms.RichTextBoxFinds.Reverse

        ' The values are stored before the event is raised so its handler sees the text and flags
        ' from this click.
        HelpViewer.SearchFlags = flags
        HelpViewer.SearchString = SearchText.Text
        RaiseEvent DialogFindNext(sender, e)
        SearchText.Focus()
    End Sub

    Private Sub SearchText_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchText.Enter
        SearchText.SelectAll()
    End Sub

    Private Sub SearchText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchText.TextChanged
        FindNextBtn.Enabled = Me.SearchText.Text <> ""
    End Sub
End Class
End Namespace

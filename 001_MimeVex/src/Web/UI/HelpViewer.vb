Option Strict Off
Option Explicit On

Namespace Web.UI
''' <summary>
''' The help window that HelpModule.ShowHelp opens: the topic's text in a read-only RichTextBox,
''' Ctrl+F opens a FindDialog whose Find Next searches it. Its placement is kept in
''' c_helpLoc/c_helpSize for the next ShowHelp.
''' </summary>
Friend Class HelpViewer
    Inherits System.Windows.Forms.Form

    Friend Shared SearchFlags As System.Windows.Forms.RichTextBoxFinds = System.Windows.Forms.RichTextBoxFinds.None
    Friend Shared SearchString As String = ""

    Friend WithEvents TopicText As System.Windows.Forms.RichTextBox
    Private WithEvents _findDialog As FindDialog

    Public Sub New(ByVal topicName As String)
        MyBase.New()
        TopicText = New System.Windows.Forms.RichTextBox
        TopicText.Dock = System.Windows.Forms.DockStyle.Fill
        TopicText.ReadOnly = True
        TopicText.HideSelection = False
        TopicText.Text = GetTopicText(topicName)
        Controls.Add(TopicText)
        Text = "Help - " & topicName
        ClientSize = New System.Drawing.Size(420, 260)
        StartPosition = System.Windows.Forms.FormStartPosition.Manual
        KeyPreview = True
        ShowInTaskbar = False
    End Sub

    Private Shared Function GetTopicText(ByVal topicName As String) As String
        Select Case topicName
            Case "File Reference Editor"
                Return "File Reference Editor" & vbLf & vbLf & _
                    "Enter the file that the player shows. The file reference must be either empty, " & _
                    "an http address (http:...), or a relative path and file (no drive letter or other ':')." & vbLf & _
                    "OK accepts a valid reference; Cancel leaves the property as it was." & vbLf & _
                    "Press Ctrl+F to find text in this help."
        End Select
        Return topicName & vbLf & vbLf & "No help is available for this topic."
    End Function

    ''' <summary>
    ''' Centres the viewer on its owner, or with useDefaultLoc places it at the owner's right edge.
    ''' </summary>
    Friend Sub CenterForm(ByVal owner As System.Windows.Forms.Form, ByVal useDefaultLoc As Boolean)
        If useDefaultLoc Then
            Me.Left = owner.Right
            Me.Top = owner.Top
        Else
            Me.Left = CInt(owner.Left + (owner.Width / 2) - (Me.Width / 2))
            Me.Top = CInt(owner.Top + (owner.Height / 2) - (Me.Height / 2))
        End If
    End Sub

    Private Sub HelpViewer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Control AndAlso e.KeyCode = System.Windows.Forms.Keys.F Then
            ShowFind()
            e.Handled = True
        End If
    End Sub

    Friend Sub ShowFind()
        If _findDialog Is Nothing OrElse _findDialog.IsDisposed Then
            _findDialog = New FindDialog
            _findDialog.Owner = Me
            _findDialog.CenterForm(Me)
        End If
        _findDialog.Show()
        _findDialog.Activate()
    End Sub

    ''' <summary>
    ''' Searches from the end of the selection (from its start when searching up) and selects the
    ''' match; Find returns -1 when there is none, and the selection stays.
    ''' </summary>
    Private Sub FindDialog_FindNext(ByVal sender As Object, ByVal e As System.EventArgs) Handles _findDialog.DialogFindNext
        Dim found As Integer
        If (SearchFlags And System.Windows.Forms.RichTextBoxFinds.Reverse) <> 0 Then
            found = TopicText.Find(SearchString, 0, TopicText.SelectionStart, SearchFlags)
        Else
            found = TopicText.Find(SearchString, TopicText.SelectionStart + TopicText.SelectionLength, SearchFlags)
        End If
        If found >= 0 Then
            TopicText.Select(found, SearchString.Length)
        Else
            System.Media.SystemSounds.Beep.Play()
        End If
    End Sub

    Private Sub HelpViewer_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        c_helpLoc = Me.Location
        c_helpSize = Me.Size
    End Sub
End Class
End Namespace

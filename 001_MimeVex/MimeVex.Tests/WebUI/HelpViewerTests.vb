Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' HelpModule.ShowHelp and FindDialog (Mono WinForms under Xvfb): the help window, Find Next and
''' the kept placement.
''' </summary>
Public Class HelpViewerTests
    ''' <summary>
    ''' The assembly is reached through one of its public types, because HelpModule and its ShowHelp
    ''' are non-public and only reflection can call them.
    ''' </summary>
    Private Shared ReadOnly Library As Assembly = GetType(MimeVex.Web.UI.ClickEventArgs).Assembly

    Private Shared Function ShowHelp(ByVal owner As Form) As Form
        Library.GetType("MimeVex.Web.UI.HelpModule").GetMethod("ShowHelp", BindingFlags.NonPublic Or BindingFlags.Static) _
            .Invoke(Nothing, New Object() {"File Reference Editor", owner, False})
        ' DoEvents lets the new window show and lay out before its size and location are read.
        Application.DoEvents()
        ' The most recently owned form is taken to be the viewer just opened.
        Return owner.OwnedForms(owner.OwnedForms.Length - 1)
    End Function

    Private Shared Function Find(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        ' The search covers all nested controls, and indexing (0) throws if no control has that
        ' name.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub ShowHelpFindNextAndKeptPlacement()
        Using owner As New Form
            owner.StartPosition = FormStartPosition.Manual
            owner.Bounds = New Rectangle(100, 100, 600, 400)
            owner.Show()
            Dim viewer As Form = ShowHelp(owner)
            Assert.Equal("Help - File Reference Editor", viewer.Text)
            ' The viewer is centred on the owner with integer halves: a 400-wide viewer gives x =
            ' 100 + (600 - 400) \ 2 = 200.
            Assert.Equal(New Point(100 + (600 - viewer.Width) \ 2, 100 + (400 - viewer.Height) \ 2), viewer.Location)
            Dim text As RichTextBox = Find(Of RichTextBox)(viewer, "TopicText")
            Assert.Contains("either empty, an http address (http:...), or a relative path and file", text.Text)

            ' Ctrl+F opens the Find dialog, owned by the viewer.
            viewer.GetType().GetMethod("HelpViewer_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
                .Invoke(viewer, New Object() {viewer, New KeyEventArgs(Keys.Control Or Keys.F)})
            Dim dialog As Form = viewer.OwnedForms(0)
            Assert.Equal("FindDialog", dialog.Name)
            Dim findNext As Button = Find(Of Button)(dialog, "FindNextBtn")
            ' Find Next stays disabled while the search text is empty.
            Assert.False(findNext.Enabled)
            Find(Of TextBox)(dialog, "SearchText").Text = "file"
            findNext.PerformClick()
            ' The first search starts at the top and ignores case, so "file" selects "File" at 0.
            Assert.Equal(0, text.SelectionStart)
            Assert.Equal("File", text.SelectedText)
            findNext.PerformClick()
            ' Find Next continues after the current selection, so the expected position is the
            ' next case-insensitive "file" from index 1.
            Dim second As Integer = text.Text.IndexOf("file", 1, StringComparison.OrdinalIgnoreCase)
            Assert.Equal(second, text.SelectionStart)
            ' Match Case skips "File"/"file" only by case; Search Up goes back.
            Find(Of CheckBox)(dialog, "MatchCaseBtn").Checked = True
            Find(Of TextBox)(dialog, "SearchText").Text = "File"
            findNext.PerformClick()
            Assert.Equal(second, text.SelectionStart)
            Find(Of CheckBox)(dialog, "SearchUpBtn").Checked = True
            findNext.PerformClick()
            Assert.Equal(0, text.SelectionStart)
            dialog.Close()

            ' The next ShowHelp opens where the last viewer was closed.
            viewer.Location = New Point(30, 40)
            viewer.Size = New Size(500, 300)
            Dim again As Form = ShowHelp(owner)
            Assert.True(viewer.IsDisposed)
            Assert.Equal(New Point(30, 40), again.Location)
            Assert.Equal(New Size(500, 300), again.Size)
            again.Close()
        End Using
    End Sub
End Class

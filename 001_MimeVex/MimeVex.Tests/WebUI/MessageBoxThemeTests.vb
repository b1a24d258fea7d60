Imports MimeVex.Web.UI

''' <summary>
''' MessageBox.GetTheme: the theme file is checked against the embedded schema, the theme is picked
''' by name (any case), and buttons the file leaves out keep their default captions.
''' </summary>
Public Class MessageBoxThemeTests
    Private Shared Function ThemeFile(ByVal body As String) As String
        ' GetTempFileName creates the file empty; it is overwritten here and deleted in the tests'
        ' Finally blocks.
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, "<MessageBoxThemes>" & body & "</MessageBoxThemes>")
        Return f
    End Function

    ''' <summary>
    ''' The six area elements a theme needs; the invalid file below leaves out Title, which the
    ''' schema check rejects.
    ''' </summary>
    Private Const Parts As String = "<Body CssClass='b'/><ButtonsArea CssClass='ba'/><InputBoxArea CssClass='ia'/><InputBox CssClass='i'/><Message CssClass='m'/><Title CssClass='t'/>"

    <Fact>
    Public Sub ThemeIsReadByNameWithDefaultsForMissingButtons()
        Dim f As String = ThemeFile("<MessageBoxTheme Name='Other'>" & Parts & "</MessageBoxTheme>" & _
            "<MessageBoxTheme Name='Blue Sky'><MessageBoxButtons><Button2 Text='Nope' Image='no.gif' ClassName='c'/></MessageBoxButtons>" & Parts & "</MessageBoxTheme>")
        Try
            ' "blue sky" matches "Blue Sky" although the case differs, and the earlier "Other"
            ' theme is passed over.
            Dim t As MessageBoxTheme = New MessageBox().GetTheme("blue sky", f)
            Assert.Equal("Nope", t.Button2.Text)
            Assert.Equal("no.gif", t.Button2.ImgPath)
            ' Buttons missing from the file keep their default captions, such as "Yes" for Button1
            ' and "X" for the close button.
            Assert.Equal("Yes", t.Button1.Text)
            Assert.Equal("X", t.ButtonClose.Text)
            Assert.Equal("ba", t.ButtonsAreaClass)
            ' GetButton returns the same object as the matching property, and gives Nothing for
            ' ButtonUndefined.
            Assert.Same(t.Button4, t.GetButton(MessageBoxButtons.Button4))
            Assert.Null(t.GetButton(MessageBoxButtons.ButtonUndefined))
        Finally
            File.Delete(f)
        End Try
    End Sub

    <Fact>
    Public Sub UnknownThemeOrInvalidFileFails()
        Dim f As String = ThemeFile("<MessageBoxTheme Name='A'>" & Parts & "</MessageBoxTheme>")
        Dim bad As String = ThemeFile("<MessageBoxTheme Name='A'>" & Parts.Replace("<Title CssClass='t'/>", "") & "</MessageBoxTheme>")
        Try
            ' Assert.Throws(Of Exception) needs the exact type Exception; the specific reason is
            ' only in its InnerException.
            Dim missing As Exception = Assert.Throws(Of Exception)(Function() New MessageBox().GetTheme("B", f))
            Assert.Contains("Theme named 'B' was not found", missing.InnerException.Message)
            Dim invalid As Exception = Assert.Throws(Of Exception)(Function() New MessageBox().GetTheme("A", bad))
            Assert.Equal("Error in message box theme configuration file.", invalid.InnerException.Message)
        Finally
            File.Delete(f)
            File.Delete(bad)
        End Try
    End Sub
End Class

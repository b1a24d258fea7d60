Imports System.Web

Namespace RapidSpell

    Public Class RapidSpellPagesTests

        <Fact>
        Public Sub PopupCheckerListsBadWordsWithSuggestions()
            Dim main As String = SiteHost.Get("/Main.aspx")
            Console.WriteLine(main)
            Assert.Contains("function popUpCheckSpellingL1(", main)
            Assert.Contains("var rsTCIntL1 = new RSStandardInterface('TextBox1');", main)
            Dim page As String = SiteHost.PostForm("/Checker.aspx", "textToCheck", "This sentense is fine", "mode", "popup", "InterfaceObject", "rsTCIntL1")
            Assert.Contains("var badWords = [{text:""sentense"",e:""sentense"",start:5,end:13,suggestions:[""sentence""", page)
            Assert.Contains("name='documentTextPanel'", page)
        End Sub
    End Class
End Namespace

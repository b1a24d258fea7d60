Imports System.Text.RegularExpressions

Namespace RapidSpell

    ''' <summary>
    ''' The client halves of the popup and inline checks in headless Chromium: each Browser*.aspx
    ''' page of the test site drives its check and writes the steps into &lt;pre id="result"&gt;.
    ''' </summary>
    Public Class RapidSpellBrowserTests

        Private Shared Function Run(ByVal page As String) As String
            Dim dom As String = HeadlessChromium.DumpDom(SiteHost.Serve() & page, 15000)
            Return Regex.Match(dom, "<pre id=""result"">([^<]*)</pre>").Groups(1).Value
        End Function

        <Fact>
        Public Sub PopupCheckReturnsCorrectedText()
            Assert.Equal("errors 3 sentense:sentence" & vbLf & "alert The Spelling Check Is Complete." & vbLf & _
                "text This sentence has the error and the other.", Run("BrowserPopup.aspx"))
        End Sub

        <Fact>
        Public Sub MultipleChecksEachBoxThenFinishes()
            ' Default settings: the second box is checked in update mode, which Chromium (a Safari
            ' user agent) starts through RapidSpellSafariHelper.html.
            Assert.Equal("finish Th first box is wrong.|The send box too.", Run("BrowserMultiple.aspx"))
        End Sub

        <Fact>
        Public Sub InlineMenuCorrectsMarkedWords()
            Assert.Equal("errors 3" & vbLf & "state edit" & vbLf & "text Hello there, the end the", Run("BrowserInline.aspx"))
        End Sub
    End Class
End Namespace

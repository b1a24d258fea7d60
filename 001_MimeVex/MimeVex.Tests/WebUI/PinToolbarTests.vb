Imports System.Collections.Specialized
Imports System.Text.RegularExpressions

''' <summary>
''' The iframe toolbar on WebUI/Site/pinToolbar.aspx, run in-process: the client script that
''' builds the toolbars, and the postback that restores the items' state and raises the event.
''' </summary>
Public Class PinToolbarTests
    Implements IClassFixture(Of PageHost)

    ''' <summary>
    ''' One PageHost is shared by every test in the class.
    ''' </summary>
    Private ReadOnly _host As PageHost

    Public Sub New(ByVal host As PageHost)
        _host = host
    End Sub

    Private Shared Function Log(ByVal html As String) As String
        ' Non-greedy within one line: the first log div's text, or an empty string when there is
        ' none.
        Return Regex.Match(html, "<div id=""log"">(.*?)</div>").Groups(1).Value
    End Function

    <Fact>
    Public Sub RendersTheToolbarScriptAndItsIframe()
        Dim html As String = _host.Get("pinToolbar.aspx")
        Assert.Contains("<iframe id=""pt"" name=""pt"" src=""/toolbar/pinToolbar.html""", html)
        Assert.Contains("function toolbarCreatept(objToolbars,id) {", html)
        Assert.Contains("objToolbars.createCheckButton(""Italic"","""",""tbEvent_pt"","""",""italic"",false,"""");", html)
        Assert.Contains("cmbStyleCombo.selectedIndex = ""1"";", html)
        Assert.Contains("function tbEvent_pt(id,keyCode) {", html)
    End Sub

    <Fact>
    Public Sub PostbackRestoresTheStatusAndRaisesTheItemsEvent()
        Dim html As String = _host.Get("pinToolbar.aspx")
        Dim fields As New NameValueCollection
        fields("__EVENTTARGET") = "pt"
        fields("__EVENTARGUMENT") = "italic"
        ' __pt_status holds "id:value;" pairs for every item; the event argument names the item,
        ' and its kind picks the event: a button's "1" reads as True, a combo gives ItemChanged, a
        ' colour gives ColorChange, and a text box gives TextEntered.
        fields("__pt_status") = "italic:1;color:#00ff00;size:large;pick:42;find:abc;font:arial;"
        Assert.Equal("ButtonClick:italic=True;", Log(_host.PostBack("pinToolbar.aspx", html, fields)))
        fields("__EVENTARGUMENT") = "font"
        Assert.Equal("ItemChanged:font=arial;", Log(_host.PostBack("pinToolbar.aspx", html, fields)))
        fields("__EVENTARGUMENT") = "color"
        Assert.Equal("ColorChange:color=#00ff00;", Log(_host.PostBack("pinToolbar.aspx", html, fields)))
        fields("__EVENTARGUMENT") = "find"
        Assert.Equal("TextEntered:find=abc;", Log(_host.PostBack("pinToolbar.aspx", html, fields)))
    End Sub

    <Fact>
    Public Sub PostedTextKeepsItsColon()
        Dim html As String = _host.Get("pinToolbar.aspx")
        Dim fields As New NameValueCollection
        fields("__EVENTTARGET") = "pt"
        fields("__EVENTARGUMENT") = "find"
        ' The value is everything after the item id's colon, so a value such as "10:30" keeps its
        ' own colon.
        fields("__pt_status") = "find:10:30;"
        Assert.Equal("TextEntered:find=10:30;", Log(_host.PostBack("pinToolbar.aspx", html, fields)))
    End Sub
End Class

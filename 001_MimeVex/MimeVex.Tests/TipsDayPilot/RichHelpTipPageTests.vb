Imports System.Text.RegularExpressions

''' <summary>
''' RichHelpTip on pages of the test site, run in-process, and its client script in Chromium.
''' </summary>
Public Class RichHelpTipPageTests
    Private Shared Function Fetch(ByVal page As String, Optional ByVal body As String = Nothing) As String
        ' Answer returns an array whose item 0 is the status code and item 2 the body bytes, which
        ' are decoded as UTF-8; every fetch has to return 200.
        Dim r As Object() = TipSite.Host().Answer(page, "", body, Nothing, TipSite.UserAgent)
        Assert.Equal(200, CInt(r(0)))
        Return System.Text.Encoding.UTF8.GetString(CType(r(2), Byte()))
    End Function

    <Fact>
    Public Sub TipFromPropertiesRendersItsBodyAndAnswersFeedback()
        Dim html As String = Fetch("Tip.aspx")
        ' The body div is closed, and the tip inside the panel leaves its tags balanced.
        Assert.Contains("<div id=""Tip1_Content"" type=""Popup"" Height=""100"" Width=""100"" scroll=""no"" style=""Display:none;"">", html)
        ' The tip content must not leave stray closing p or br tags.
        Assert.DoesNotContain("</p>", html)
        Assert.DoesNotContain("</br>", html)
        ' The hidden Tip1$Data field sits inside the content div before it closes, and the panel
        ' closes before the result div.
        Assert.Matches("</a></div><input name=""Tip1\$Data""[^>]*>\s*</div>\s*<div id=""result"">", html)
        ' The TextBox to help gets its handlers, and every call names the content div.
        Assert.Matches("id=""Name"" onfocus=""return \(showPopup\(&#39;Tip1&#39;,&#39;Tip1_Content&#39;", html)
        Assert.Contains("onhelp=", html)
        Assert.Contains("function showPopup(", html)

        ' Posting false in the tip's hidden field reaches the feedback handler, whose answer
        ' appears as Response:False.
        Dim posted As String = Fetch("Tip.aspx", TipSite.PostBody(html, "Tip1$Data", "false"))
        Assert.Contains("Response:False;", posted)
    End Sub

    <Fact>
    Public Sub AutoPostBackBuildsTheTipOnlyWhenAsked()
        Dim html As String = Fetch("AutoTip.aspx")
        ' The content div is not rendered before a post back; its id may appear only in the
        ' showPopup call, which is removed before the check.
        Assert.DoesNotContain("Tip2_Content", html.Replace("showPopup('Tip2','Tip2_Content'", ""))
        ' The client script puts show into the hidden field; the Replace undoes the attribute
        ' encoding of the quotes.
        Assert.Contains("value = 'show';", html.Replace("&#39;", "'"))

        ' Posting show makes the server build the tip, so the content div now appears as type Div,
        ' together with the showPopup call that names it.
        Dim shown As String = Fetch("AutoTip.aspx", TipSite.PostBody(html, "Tip2$Data", "show"))
        Assert.Contains("Shown;", shown)
        Assert.Contains("<div id=""Tip2_Content"" type=""Div""", shown)
        Assert.Contains("showPopup('Tip2','Tip2_Content','','Later','resizable',true,0,0,'show',10);", shown)
    End Sub

    <Fact>
    Public Sub TipFromXmlIsTransformedWithTheConfig()
        Dim html As String = Fetch("XmlTip.aspx")
        ' The XML tip is turned into HTML, so no XML declaration reaches the page.
        Assert.DoesNotContain("<?xml", html)
        ' With Singleline the dot crosses line breaks, and the lazy match ends at the first
        ' closing div.
        Dim tip As String = Regex.Match(html, "<div id=""XmlTip_Content"".*?</div>", RegexOptions.Singleline).Value
        ' RichHelpTip.config sets the display type (any case) and the title class for every
        ' culture, and the feedback title for en-US; the tip's own element wins over the config.
        Assert.StartsWith("<div id=""XmlTip_Content"" type=""Div"" Height=""100"" Width=""100"" scroll=""no"" style=""Display:none;"">", tip)
        Assert.Contains("<h3 id=""XmlTip_Header"" class=""tipTitle"">From XML</h3>", tip)
        ' The relative image path comes out as an absolute URL on the request's host.
        Assert.Contains("<img alt=""Tip"" src=""http://127.0.0.1/img/tip.gif"">", tip)
        Assert.Contains("Helpful?", tip)
        ' The feedback link posts 'true' together with the tip id.
        Assert.Contains("<a href=""javascript:postFeedback('true','XmlTip');"">Sure</a>", tip)
        Assert.Contains("onclick=""document.getElementById('XmlTip_Content').style.display='none';return false;""", tip)
        ' Problems are reported through HelpException; the page still renders.
        Assert.Contains("Exception:Validation error with Xml document.", html)
        Assert.Matches("Exception:The file ~/missing.xslt expected at .* doesn't exist.;", html)
        ' The tip that fails validation still gets its content div.
        Assert.Contains("<div id=""BadTip_Content""", html)
    End Sub

    <Fact>
    Public Sub ClientScriptShowsHidesAndPostsTheAnswer()
        Dim html As String = Fetch("Tip.aspx")
        ' The appended script stubs form submit to count calls and logs the div's display after
        ' each step, adding +popup when the page's popup variable is set: the show button, the
        ' close button, F1 (keyCode 112), focusout, then type Window with window.open stubbed to
        ' capture the features and the written HTML, and finally the Yes button.
        Dim script As String =
            "<div id=""out""></div><script>" &
            "var log = [], submitted = 0; HTMLFormElement.prototype.submit = function () { submitted++; };" &
            "var div = document.getElementById('Tip1_Content'), box = document.getElementById('Name');" &
            "function state(w) { log.push(w + '=' + div.style.display + (popup ? '+popup' : '')); }" &
            "document.getElementById('Tip1_show').click(); state('show');" &
            "log.push('left=' + (parseInt(div.style.left) > 0) + ',width=' + div.style.width);" &
            "document.getElementById('Tip1_Close').onclick(); state('close');" &
            "box.dispatchEvent(new KeyboardEvent('keydown', {keyCode: 112, bubbles: true, cancelable: true})); state('f1');" &
            "box.dispatchEvent(new FocusEvent('focusout', {bubbles: true})); state('blur');" &
            "var opened = ''; window.open = function (u, n, f) { opened = f + '|'; return { document: { open: function () {}, write: function (h) { opened += h; }, close: function () {} }, focus: function () {} }; };" &
            "div.setAttribute('type', 'Window'); document.getElementById('Tip1_show').click();" &
            "log.push('window=' + /^resizable,scrollbars,width=100,height=100\|<html><head><title>Name help<\/title>[\s\S]*Type your full name/.test(opened) + ',' + div.style.display);" &
            "document.getElementById('Tip1_Yes').onclick();" &
            "log.push('data=' + document.getElementById('Tip1_Data').value + ',submitted=' + submitted);" &
            "document.getElementById('out').textContent = log.join(';');" &
            "</script></body>"
        ' The script goes in before the page's last closing body tag, so it runs after the page's
        ' markup and scripts.
        Dim dom As String = TipSite.RunInChromium(html.Substring(0, html.LastIndexOf("</body>")) & script)
        Dim result As String = TipSite.Result(dom, "out")
        ' Show and F1 display the div with popup set; close and blur hide it; the Window type
        ' writes a new window with the features plus width and height while the div stays hidden;
        ' Yes stores true and submits once.
        Assert.Equal("show=block+popup;left=true,width=100px;close=none;f1=block+popup;blur=none;window=true,none;data=true,submitted=1", result)

        ' The answer the script put in the hidden field reaches the server as Response.
        Dim posted As String = Fetch("Tip.aspx", TipSite.PostBody(html, "Tip1$Data", "true"))
        ' Posting true gives the same handler the opposite answer to the earlier false post.
        Assert.Contains("Response:True;", posted)
    End Sub
End Class

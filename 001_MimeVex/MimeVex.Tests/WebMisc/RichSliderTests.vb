Imports System.Text.RegularExpressions
Imports MimeVex.Web.UI

Namespace WebMisc

    ''' <summary>
    ''' xUnit hands every class in the "site" collection the same SiteFixture through this
    ''' constructor. The Modern host carries the App_Browsers file and the Plain host does not, so
    ''' the same page can be compared with and without it.
    ''' </summary>
    <Collection("site")> Public Class RichSliderTests
        Private ReadOnly _site As SiteFixture

        Public Sub New(ByVal site As SiteFixture)
            _site = site
        End Sub

        ''' <summary>
        ''' On the Modern host a Chrome agent gets the script-driven slider. Its name is registered
        ''' in the RichSliders array, its settings sit as attributes on the outer span, and its
        ''' value of 2.5 is kept in a hidden input.
        ''' </summary>
        <Fact> Public Sub ModernBrowsersGetTheDomSliderWithItsSkin()
            Dim html As String = _site.Modern.Get("Slider.aspx", "", WebHost.Chrome).Text
            Assert.Contains("RichSliderClient", html)
            Assert.Matches("var RichSliders =\s*new Array\('slider'\)", html)
            Assert.Contains("var slider_ch = new Array();", html)
            ' Only the opening tag of the outer span is captured, so each attribute check below
            ' applies to that tag and not to any other text on the page. The AutoPostBack value
            ' appears HTML-encoded, with &#39; standing for the apostrophe.
            Dim outer As String = Regex.Match(html, "<span [^>]*id=""slider_outer""[^>]*>").Value
            For Each attr As String In New String() {"Enabled=""true""", "StartValue=""0""", "EndValue=""10""", "SmallChange=""0.5""", "Orientation=""horizontal""", "ValuePosition=""top""", "AutoPostBack=""__doPostBack(&#39;slider&#39;,&#39;&#39;)"""}
                Assert.Contains(attr, outer)
            Next
            Assert.Matches("<input type=""hidden"" size=""2"" value=""2.5"" id=""slider"" name=""slider""", html)
            ' The skin gives the images and the track thickness.
            Assert.Matches("<img src=""/img/thumb.gif"" width=""11px"" height=""20px"" dragEnabled=""true"" id=""slider_slider""", html)
            ' The skin's track image and its 4-pixel height are written with !important.
            Assert.Contains("background-image:url('/img/track.gif')!important;height:4px!important;", html)
            Assert.Contains("<img src=""/img/start.gif"" />", html)
            ' With the skin, the start image is a bare img with no id. The id-bearing start and
            ' end images show up in the Plain host's markup in the next test.
            Assert.DoesNotContain("slider_startImage", html)
        End Sub

        ''' <summary>
        ''' Without the browser file, Chrome is still recognised and gets the scripted markup, while
        ''' the Firefox agent falls back to a select list with no client script.
        ''' </summary>
        <Fact> Public Sub UnknownBrowsersGetTheKonquerorMarkupOrASelect()
            Dim chrome As String = _site.Plain.Get("Slider.aspx", "", WebHost.Chrome).Text
            Assert.Contains("id=""slider_startImage""", chrome)
            Assert.Contains("id=""slider_endImage""", chrome)
            Assert.Contains("RichSliderClient", chrome)
            Dim firefox As String = _site.Plain.Get("Slider.aspx", "", WebHost.Firefox).Text
            Dim sel As String = Regex.Match(firefox, "<select id='slider' name='slider'.*?</select>").Value
            ' 21 options fit the 0 to 10 range in steps of 0.5, since (10 − 0) / 0.5 + 1 = 21. The
            ' current 2.5 is the one selected, and 10 is the last option.
            Assert.Equal(21, Regex.Matches(sel, "<option").Count)
            Assert.Contains("<option selected >2.5</option>", sel)
            ' The double space in "<option  >" is where " selected" stands on the chosen option.
            Assert.EndsWith("<option  >10</option></select>", sel)
            Assert.DoesNotContain("RichSliderClient", firefox)
        End Sub

        <Fact> Public Sub ARequestWithoutUserAgentGetsTheSelect()
            ' Passing Nothing sends the request with no User-Agent header at all.
            Dim html As String = _site.Plain.Get("Slider.aspx", "", Nothing).Text
            Assert.Contains("<select id='slider' name='slider'", html)
        End Sub

        ''' <summary>
        ''' The page is fetched first so that its __VIEWSTATE can be posted back.
        ''' __EVENTTARGET=slider makes the request a postback from the slider, and the slider field
        ''' carries the new value. Both values are URL-encoded because view state can hold +, / and
        ''' =.
        ''' </summary>
        Private Function PostValue(ByVal value As String) As String
            Dim page As String = _site.Modern.Get("Slider.aspx", "", WebHost.Chrome).Text
            Dim viewState As String = Regex.Match(page, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value
            Dim form As String = "__VIEWSTATE=" & System.Web.HttpUtility.UrlEncode(viewState) & "&__EVENTTARGET=slider&__EVENTARGUMENT=&slider=" & System.Web.HttpUtility.UrlEncode(value)
            Return _site.Modern.Post("Slider.aspx", "", WebHost.Chrome, form, Nothing).Text
        End Function

        ''' <summary>
        ''' The page starts at 2.5, so 7.5 is a change. 12 lies above EndValue 10 and is reported as
        ''' 10, which is still a change. 2.5 is no change, and "x" is not a number, so neither of
        ''' those raises the event.
        ''' </summary>
        <Fact> Public Sub PostBackRaisesValueChangedWithTheValueKeptInRange()
            Assert.StartsWith("changed:7.5", PostValue("7.5"))
            Assert.StartsWith("changed:10", PostValue("12"))
            Assert.DoesNotContain("changed:", PostValue("2.5"))
            Assert.DoesNotContain("changed:", PostValue("x"))
        End Sub

        ''' <summary>
        ''' Nothing and a Value of 100 pass, while 101 throws. Equal start and end values throw, and
        ''' a small step of 0 throws.
        ''' </summary>
        <Fact> Public Sub ValidatePropertiesRejectsBadRanges()
            RichSlider.ValidateProperties(Nothing)
            RichSlider.ValidateProperties(New RichSlider With {.Value = 100})
            Assert.Throws(Of RichSliderException)(Sub() RichSlider.ValidateProperties(New RichSlider With {.StartValue = 5, .EndValue = 5}))
            Assert.Throws(Of RichSliderException)(Sub() RichSlider.ValidateProperties(New RichSlider With {.Value = 101}))
            Assert.Throws(Of RichSliderException)(Sub() RichSlider.ValidateProperties(New RichSlider With {.SliderStepSmall = 0}))
        End Sub

        ''' <summary>
        ''' The worked numbers come from fakes defined below: a 210-pixel track with its left edge
        ''' at x=100, and a 10-by-20 thumb.
        ''' </summary>
        <Fact> Public Sub ClientScriptDragsSnapsAndPostsBack()
            ' The embedded script against the rendered settings, in node with a small DOM: a track
            ' 210 pixels wide at x=100 and a thumb 10 pixels wide.
            Dim html As String = _site.Modern.Get("Slider.aspx", "", WebHost.Chrome).Text
            ' Singleline lets the dot cross line breaks, so the whole script between the HTML
            ' comment markers is captured.
            Dim script As String = Regex.Match(html, "<script language='javascript'><!--(.*?)//--></script>", RegexOptions.Singleline).Groups(1).Value
            ' Only the attribute text that comes before the id of the outer span is captured.
            Dim outer As String = Regex.Match(html, "<span ([^>]*)id=""slider_outer""").Groups(1).Value
            Dim attrs As New Text.StringBuilder
            For Each m As Match In Regex.Matches(outer, "(\w+)=""([^""]*)""")
                ' HtmlDecode turns &#39; back into apostrophes, which are then escaped so the
                ' value can sit inside a single-quoted JS literal.
                attrs.AppendFormat("'{0}':'{1}',", m.Groups(1).Value, System.Web.HttpUtility.HtmlDecode(m.Groups(2).Value).Replace("'", "\'"))
            Next
            ' Stubs replace the browser. __doPostBack records its target, window.addEventListener
            ' collects the load handlers so they can be run by hand, and getElementById returns
            ' fake elements whose sizes drive the script's arithmetic.
            Dim js As String = "var posted=null,loads=[];function __doPostBack(t,a){posted=t;}" & _
                "var window={addEventListener:function(n,f){loads.push(f);}};var attrs={" & attrs.ToString() & "};" & _
                "var els={slider_outer:{getAttribute:function(n){return n in attrs?attrs[n]:null;}}," & _
                "slider_div:{offsetWidth:210,clientWidth:210,offsetHeight:4,clientHeight:4,style:{},getBoundingClientRect:function(){return {left:100,top:50};}}," & _
                "slider_slider:{offsetWidth:10,offsetHeight:20,style:{}},slider:{value:'2.5'},slider_label:{innerHTML:''}};" & _
                "var document={getElementById:function(id){return els[id]||null;}};var RichSliders=['slider'];" & vbLf & _
                script & vbLf & _
                "loads.forEach(function(f){f();});var t=els.slider_slider,out=[t.style.left,t.style.top,t.style.visibility];" & _
                "t.onmousedown({});document.onmousemove({clientX:100+5+152,clientY:0});out.push(els.slider.value,els.slider_label.innerHTML,String(posted));" & _
                "document.onmouseup();out.push(t.style.left,String(posted));" & _
                "posted=null;els.slider_div.onmousedown({clientX:100,clientY:0});out.push(els.slider.value);" & _
                "console.log(out.join('|'));"
            ' The usable track is 210 − 10 = 200 px, so 2.5 of 10 puts the thumb at 50px, and (4 −
            ' 20) / 2 = −8px centres it on the track. The move to x=257 is 157 px into the track,
            ' 152 after half the thumb, which is 7.6 and lands on 7.5 at the 0.5 step; 7.5 maps
            ' back to 150px. The postback happens on mouseup, not during the drag, and a press at
            ' the track's left edge gives 0.0.
            Assert.Equal("50px|-8px|visible|7.5|7.5|null|150px|slider|0.0", NodeJs.Run(js))
        End Sub
        ''' <summary>
        ''' Both drags run on the Modern host. The first, second and third arguments are JS
        ''' expressions spliced into the driver, with t, tr and th in scope.
        ''' </summary>
        <Fact> Public Sub ThumbDragsInChromium()
            ' The rendered page in headless Chromium: the thumb shows, a drag to three quarters of
            ' the track gives 7.5 in the input and the label, and the postback call runs.
            Assert.Equal("visible|post:slider|7.5|7.5", DragInChromium("Slider.aspx", "t.style.visibility", "tr.left+0.75*tr.width", "tr.top"))
            ' A vertical track runs up to its end label: the thumb of 125 (100 to 200) starts in the
            ' lower half, and a drag to the top gives the end value.
            Assert.Equal("true|post:slider|200|200", DragInChromium("VerticalSlider.aspx", "th.top+th.height/2>tr.top+tr.height/2", "tr.left", "tr.top"))
        End Sub

        ''' <summary>
        ''' The driver replaces &lt;/body&gt;, and its work is deferred with setTimeout inside a
        ''' load listener, so the page's own load handlers have placed the thumb before it reads
        ''' anything. The first expression is read before __doPostBack is swapped out. The results
        ''' are written into div#out, which the regex reads back out of the dumped DOM.
        ''' </summary>
        Private Function DragInChromium(ByVal page As String, ByVal first As String, ByVal x As String, ByVal y As String) As String
            Dim html As String = _site.Modern.Get(page, "", WebHost.Chrome).Text
            Dim driver As String = "<div id=""out""></div><script>window.addEventListener('load',function(){setTimeout(function(){" & _
                "var d=document,t=d.getElementById('slider_slider'),tr=d.getElementById('slider_div').getBoundingClientRect(),th=t.getBoundingClientRect();" & _
                "var o=[" & first & "];" & _
                "window.__doPostBack=function(a){o.push('post:'+a);};" & _
                "t.dispatchEvent(new MouseEvent('mousedown',{bubbles:true,clientX:th.left+2,clientY:th.top+2}));" & _
                "d.dispatchEvent(new MouseEvent('mousemove',{bubbles:true,clientX:" & x & ",clientY:" & y & "}));" & _
                "d.dispatchEvent(new MouseEvent('mouseup',{bubbles:true}));" & _
                "o.push(d.getElementById('slider').value,d.getElementById('slider_label').innerHTML);" & _
                "d.getElementById('out').textContent=o.join('|');},0);});</script></body>"
            ' A GUID in "N" form, 32 hex digits with no hyphens, keeps concurrent runs from
            ' sharing a file.
            Dim file As String = Path.Combine(Path.GetTempPath(), "mv-slider-" & Guid.NewGuid().ToString("N") & ".html")
            System.IO.File.WriteAllText(file, html.Replace("</body>", driver))
            Dim dom As String = HeadlessChromium.DumpDom("file://" & file)
            Return Regex.Match(dom, "<div id=""out"">([^<]*)</div>").Groups(1).Value
        End Function
    End Class
End Namespace

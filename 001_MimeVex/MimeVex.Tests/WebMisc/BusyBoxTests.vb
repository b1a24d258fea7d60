Imports System.Text.RegularExpressions
Imports MimeVex.Web.UI.BusyBox

Namespace WebMisc

    ''' <summary>
    ''' This class joins the "site" collection, so xUnit shares one SiteFixture with the other
    ''' classes in that collection and does not run them in parallel.
    ''' </summary>
    <Collection("site")> Public Class BusyBoxTests
        Private ReadOnly _site As SiteFixture

        Public Sub New(ByVal site As SiteFixture)
            _site = site
        End Sub

        <Fact> Public Sub PageWiresTheOverlayToTheButtonAndThePanel()
            ' The Modern host, given the Chrome user agent, receives the full markup and scripts.
            Dim html As String = _site.Modern.Get("Busy.aspx", "", WebHost.Chrome).Text
            ' The overlay starts hidden and fixed; the pattern leaves the rest of its style open.
            Assert.Matches("<div id=""busy"" style=""display:none;position:fixed;[^""]*"">", html)
            Assert.Matches("<div id=""busy_title"" style=""font-weight:bold;"">\s*Saving\s*</div>", html)
            Assert.Contains("<img id=""busy_img"" src=""/BusyBoxDotNet.axd?res=Clock.gif""", html)
            Assert.Contains("<script src=""/BusyBoxDotNet.axd?res=busybox.js"" type=""text/javascript""></script>", html)
            Assert.Contains("BusyBox.Create('busy','dock','bottom','backout','onpostbackonly');", html)
            ' The apostrophes in onclick are HTML-encoded as &#39;, and the parentheses are
            ' escaped for the regex.
            Assert.Matches("<input type=""submit"" name=""save"" value=""Save""[^>]*onclick=""BusyBox.Show\(&#39;busy&#39;\);""", html)
            Assert.Matches("<div id=""panel"" ondblclick=""BusyBox.Show\(&#39;busy&#39;\);"">", html)
        End Sub

        ''' <summary>
        ''' Decompresses a whole gzip body into a byte array; it is used for both the script and the
        ''' GIF responses.
        ''' </summary>
        Private Shared Function Gunzip(ByVal data As Byte()) As Byte()
            Using z As New IO.Compression.GZipStream(New MemoryStream(data), IO.Compression.CompressionMode.Decompress), m As New MemoryStream
                z.CopyTo(m)
                Return m.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' Reads an embedded resource whose name is "MimeVex.Web.UI.BusyBox." followed by the given
        ''' name, for example "Scripts.busybox.js".
        ''' </summary>
        Private Shared Function Resource(ByVal name As String) As Byte()
            Using s As Stream = GetType(BusyBox).Assembly.GetManifestResourceStream("MimeVex.Web.UI.BusyBox." & name), m As New MemoryStream
                s.CopyTo(m)
                Return m.ToArray()
            End Using
        End Function

        <Fact> Public Sub HandlerServesMinifiedGzippedScriptsAndImagesAsTheFlagsSay()
            ' The unminified embedded source is the baseline for the size and content checks.
            Dim source As String = Text.Encoding.ASCII.GetString(Resource("Scripts.busybox.js"))
            Dim js As HostResponse = _site.Plain.Get("BusyBoxDotNet.axd", "res=busybox.js", WebHost.Chrome)
            ' By default the script is gzipped and sent with an Expires header.
            Assert.Equal("gzip", js.Headers("Content-Encoding"))
            Assert.StartsWith("text/javascript", js.Headers("Content-Type"))
            Assert.True(js.Headers.ContainsKey("Expires"))
            Dim minified As String = Text.Encoding.ASCII.GetString(Gunzip(js.Body))
            ' The minified text must be shorter than 70% of the source and keep no "// " comments;
            ' the text itself is the failure message.
            Assert.True(minified.Length < source.Length * 0.7, minified)
            Assert.DoesNotContain("// ", minified)
            Assert.Contains("BusyBox", minified)
            ' "busybox.js$busybox.js" asks for the script twice, and the three flags turn off
            ' gzip, minifying and caching, so the body is the source twice, each copy followed by
            ' a newline.
            Dim plain As HostResponse = _site.Plain.Get("BusyBoxDotNet.axd", "res=busybox.js$busybox.js&noGzip=1&noCompress=1&noCache=1", WebHost.Chrome)
            Assert.False(plain.Headers.ContainsKey("Content-Encoding"))
            Assert.False(plain.Headers.ContainsKey("Expires"))
            Assert.Equal(source & Environment.NewLine & source & Environment.NewLine, plain.Text)
            Dim gif As HostResponse = _site.Plain.Get("BusyBoxDotNet.axd", "res=Clock.gif", WebHost.Chrome)
            Assert.StartsWith("image/gif", gif.Headers("Content-Type"))
            ' The GIF is gzipped by default but is byte-for-byte the embedded resource once
            ' decompressed.
            Assert.Equal(Resource("Images.Clock.gif"), Gunzip(gif.Body))
            ' With only noGzip set, the body is the raw resource itself.
            Assert.Equal(Resource("Images.TwoGears.gif"), _site.Plain.Get("BusyBoxDotNet.axd", "res=TwoGears.gif&noGzip=1", WebHost.Chrome).Body)
        End Sub

        <Fact> Public Sub ClientScriptShowsTheBoxOnPostBackAndSlidesItIn()
            Dim js As String = Text.Encoding.ASCII.GetString(Resource("Scripts.busybox.js"))
            ' Builds a fake browser in JavaScript: a clock driven by "now", timers that are stored
            ' rather than run, listeners recorded by name, and a __doPostBack that records its
            ' target; the box is 300x40 in an 800x600 window.
            Dim run As String = "var now=0,timers=[],listeners={},posted=null;Date=function(){return {getTime:function(){return now;}};};" & _
                "function setInterval(f){timers.push(f);return timers.length;}function clearInterval(){}" & _
                "var box={style:{display:'none'},offsetWidth:300,offsetHeight:40};" & _
                "var document={forms:[{addEventListener:function(n,f){listeners['form_'+n]=f;}}],documentElement:{},getElementById:function(id){return id=='busy'?box:null;}};" & _
                "var window={innerWidth:800,innerHeight:600,addEventListener:function(n,f){listeners[n]=f;},__doPostBack:function(t){posted=t;}};" & vbLf & _
                js & vbLf & _
                "BusyBox.Create('busy','dock','bottom','backout','onpostbackonly');var out=[box.style.display];" & _
                "window.__doPostBack('save','');out.push(posted,box.style.display,box.style.bottom,box.style.width);" & _
                "now=200;timers[timers.length-1]();out.push(parseInt(box.style.bottom)>0);" & _
                "now=400;timers[timers.length-1]();out.push(box.style.bottom,box.style.opacity);" & _
                "BusyBox.Hide('busy');out.push(box.style.display);listeners.form_submit();out.push(box.style.display);console.log(out.join('|'));"
            ' Expected trace: hidden at first; the postback still reaches __doPostBack with "save"
            ' and shows the box at bottom -40px (its height) and width 100%; at 200 ms bottom is
            ' already above zero; at 400 ms it sits at 0px with opacity 1; Hide sets none; a form
            ' submit shows it again.
            Assert.Equal("none|save|block|-40px|100%|true|0px|1|none|block", NodeJs.Run(run))
        End Sub

        ''' <summary>
        ''' A minimal type descriptor context: only Container gets a value, and the other members
        ''' return Nothing, True or do nothing.
        ''' </summary>
        Private Class Context
            Implements System.ComponentModel.ITypeDescriptorContext
            Public Property Container As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
            Public ReadOnly Property Instance As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
            Public ReadOnly Property PropertyDescriptor As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
            Public Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged
            End Sub
            Public Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging
                Return True
            End Function
            Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
                Return Nothing
            End Function
        End Class

        <Fact> Public Sub ConvertersOfferTheBoxesOrTheOtherControls()
            Dim c As New System.ComponentModel.Container
            c.Add(New BusyBox With {.ID = "wait"})
            c.Add(New BusyBox With {.ID = "busy"})
            c.Add(New BusyBoxButton With {.ID = "save"})
            c.Add(New BusyBoxPanel With {.ID = "area"})
            c.Add(New System.Web.UI.WebControls.Label)
            Dim ctx As New Context With {.Container = c}
            ' The BusyBox converter lists only BusyBox IDs, sorted, so "busy" comes before "wait"
            ' although "wait" was added first; the generic converter lists the other controls, and
            ' the Label, which has no ID, does not appear.
            Assert.Equal(New Object() {"busy", "wait"}, New ControlUtilities.BusyBoxControlConverter().GetStandardValues(ctx).Cast(Of Object).ToArray())
            Assert.Equal(New Object() {"area", "save"}, New ControlUtilities.GenericControlConverter().GetStandardValues(ctx).Cast(Of Object).ToArray())
            ' A non-exclusive list means a value outside the offered IDs may also be entered.
            Assert.False(New ControlUtilities.BusyBoxControlConverter().GetStandardValuesExclusive(ctx))
        End Sub

        <Fact> Public Sub LibraryCarriesTheResourcesUnderTheNamesTheCodeAsks()
            Dim names As String() = GetType(BusyBox).Assembly.GetManifestResourceNames()
            ' Every name the library code asks for must exist exactly as written among the
            ' assembly's manifest resources.
            For Each n As String In New String() {"MimeVex.Web.UI.Processer.Progressor.resources", "MimeVex.Web.UI.Processer.TextProgressor.resources", _
                "MimeVex.Web.UI.Processer.ImageBlockProgressor.resources", "MimeVex.Web.UI.Processer.Label.resources", _
                "MimeVex.Web.UI.MuddledHyperlink.Resources.resources", "MimeVex.Web.UI.RichSlider.JavaScript.Ie.js", _
                "MimeVex.Web.UI.RichSlider.JavaScript.Mozilla.js", "MimeVex.Web.UI.RichSlider.JavaScript.Konqueror.js", _
                "MimeVex.Web.UI.BusyBox.Scripts.busybox.js", "MimeVex.Web.UI.Ico.TextProgressor.bmp", "MimeVex.Web.UI.Ico.ImageBlockProgressor.bmp", _
                "MimeVex.Web.UI.Ico.Label.bmp", "MimeVex.Web.UI.Ico.WebPlayer.bmp", "MimeVex.Web.UI.Ico.BusyBoxButton.bmp"}
                Assert.Contains(n, names)
            Next
            ' Each ImageTemplate member except Custom must have a GIF resource named after it.
            For Each t As String In [Enum].GetNames(GetType(ImageTemplate))
                If t <> "Custom" Then Assert.Contains("MimeVex.Web.UI.BusyBox.Images." & t & ".gif", names)
            Next
        End Sub
    End Class
End Namespace

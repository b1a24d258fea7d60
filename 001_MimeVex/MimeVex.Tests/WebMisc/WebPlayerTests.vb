Imports System.Text.RegularExpressions
Imports MimeVex.Web.UI.MediaObjects

Namespace WebMisc

    ''' <summary>
    ''' Every request here goes to the Plain host, which has no browser file, so IE6 and the modern
    ''' agents are told apart only by the default browser handling.
    ''' </summary>
    <Collection("site")> Public Class WebPlayerTests
        Private Const IE6 As String = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)"
        Private ReadOnly _site As SiteFixture

        Public Sub New(ByVal site As SiteFixture)
            _site = site
        End Sub

        ''' <summary>
        ''' The greedy, Singleline match runs to the last &lt;/div&gt; before &lt;/body&gt;, so the
        ''' player's own nested divs stay inside the captured markup.
        ''' </summary>
        Private Function Player(ByVal query As String, ByVal agent As String) As String
            Dim html As String = _site.Plain.Get("Player.aspx", query, agent).Text
            Return Regex.Match(html, "<div id=""host"">(.*)</div></body>", RegexOptions.Singleline).Groups(1).Value
        End Function

        ''' <summary>
        ''' Automatic chooses the player from the file extension, and a browser without ActiveX gets
        ''' EMBED with that player's MIME type. Lower-casing lets the RealAudio type match whatever
        ''' its case.
        ''' </summary>
        <Fact> Public Sub AutomaticPicksThePlayerFromTheExtensionInsideOneDiv()
            ' Every current browser lacks ActiveX and gets EMBED inside the positioned div.
            Dim swf As String = Player("type=Automatic&url=movie.swf", WebHost.Chrome)
            Assert.Contains("application/x-shockwave-flash", swf)
            Dim wmv As String = Player("type=Automatic&url=clip.wmv", WebHost.Chrome)
            Assert.Contains("application/x-mplayer2", wmv)
            Dim rm As String = Player("type=Automatic&url=song.rm", WebHost.Firefox)
            Assert.Contains("audio/x-pn-realaudio-plugin", rm.ToLower())
            For Each markup As String In New String() {swf, wmv, rm}
                ' Equal counts of div openings and closings, plus the leading <div, show the
                ' markup is wrapped and balanced.
                Assert.Equal(Regex.Matches(markup, "<div", RegexOptions.IgnoreCase).Count, Regex.Matches(markup, "</div>", RegexOptions.IgnoreCase).Count)
                Assert.StartsWith("<div", markup.TrimStart())
            Next
        End Sub

        ''' <summary>
        ''' The IE6 agent gets OBJECT markup with a class ID. The two Windows Media asserts differ
        ''' only in whether the type is named or chosen by version=Newest.
        ''' </summary>
        <Fact> Public Sub ActiveXBrowsersGetObjectMarkupForTheChosenVersion()
            Dim wmp6 As String = Player("type=Windows_Media_Player_6&url=clip.wmv", IE6)
            Assert.Contains("clsid:22D6F312-B0F6-11D0-94AB-0080C74C7E95", wmp6)
            Dim wmp7 As String = Player("type=Automatic&url=clip.wmv&version=Newest", IE6)
            Assert.Contains("clsid:6BF52A52-394A-11D3-B153-00C04F79FAA6", wmp7)
            Assert.Contains("clsid:D27CDB6E-AE6D-11cf-96B8-444553540000", Player("type=Flash_Player_6_mx&url=movie.swf", IE6))
            Assert.Contains("clsid:CFCDAA03-8BE4-11cf-B84B-0020AFBBCCFA", Player("type=Real_Player_G2_or_Newer&url=song.rm", IE6))
        End Sub

        <Fact> Public Sub FlashObjectCarriesOneCodebaseAttribute()
            Dim flash As String = Player("type=Flash_Player_6_mx&url=movie.swf", IE6)
            ' The assert pins the full text that closes the Flash object's opening tag, codebase
            ' included.
            Assert.Contains(" VIEWASTEXT codebase = 'http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=6,0,0,0'>", flash)
        End Sub

        <Fact> Public Sub FlashStretchesToFitOnlyWhenAsked()
            ' SCALE is showall by default. PlayerPage sets StretchToFit whenever a stretch key is
            ' present, whatever its value, and that gives exactfit.
            Assert.Contains("SCALE='showall'", Player("type=Flash_Player_6_mx&url=movie.swf", WebHost.Chrome))
            Assert.Contains("SCALE='exactfit'", Player("type=Flash_Player_6_mx&url=movie.swf&stretch=1", WebHost.Chrome))
        End Sub

        <Fact> Public Sub MediaUrlJoinsThePageFolderAlone()
            ' A quote and a slash in the page's own query stay out of the player's file URL.
            Dim wmp As String = Player("type=Windows_Media_Player_6&url=clip.wmv&from=a'b/c", IE6)
            Dim value As String = Regex.Match(wmp, "<PARAM NAME='Filename' VALUE='([^']*)'>").Groups(1).Value
            Assert.Matches("^http://[^?]*/clip\.wmv$", value)
        End Sub

        <Fact> Public Sub TextOnlyWritesTheEncodedText()
            ' "a&b", CRLF, "c" should come out HTML-encoded, with the line break turned into <br>,
            ' and no player markup at all.
            Dim text As String = Player("type=TextOnly&url=x.wmv&text=" & System.Web.HttpUtility.UrlEncode("a&b" & vbCrLf & "c"), WebHost.Chrome)
            Assert.Contains("a&amp;b<br>c</div>", text)
            Assert.DoesNotContain("EMBED", text.ToUpper())
        End Sub
    End Class
End Namespace

Namespace WebMisc

    ''' <summary>The design-time editors, run under Xvfb.</summary>
    Public Class WebPlayerDesignTests

        ''' <summary>Runs act on the first open form of the named type once it shows, while show runs.</summary>
        Private Shared Sub WithDialog(ByVal formName As String, ByVal act As Action(Of System.Windows.Forms.Form), ByVal show As Action)
            ' The WinForms timer ticks on the UI thread, and ShowDialog runs its own message loop,
            ' so the ticks keep arriving while the modal form is open. Every 50 ms they look for a
            ' visible form whose type name matches. The timer is stopped before act runs, so act
            ' runs once. Act is expected to close the dialog, which lets show return.
            Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                                       If f.GetType().Name = formName AndAlso f.Visible Then
                                           t.Stop()
                                           act(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' This blocks until the dialog closes; the timer is disposed only afterwards.
            show()
            t.Dispose()
        End Sub

        ''' <summary>
        ''' Only the form's direct child controls are searched. A text of Nothing takes the first
        ''' control of the type, and Nothing is returned when none matches.
        ''' </summary>
        Private Shared Function Find(Of T As System.Windows.Forms.Control)(ByVal f As System.Windows.Forms.Form, ByVal text As String) As T
            For Each c As System.Windows.Forms.Control In f.Controls
                If TypeOf c Is T AndAlso (text Is Nothing OrElse c.Text = text) Then Return CType(c, T)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Mono's ControlDesigner cannot be constructed, so the Edit verb's dialog is opened as
        ''' OnEdit opens it: filled from the player, shown, read back.
        ''' </summary>
        Private Shared Function EditWith(ByVal player As WebPlayer, ByVal button As String) As Object
            ' The dialog type is looked up by name, and True allows a non-public constructor.
            ' Because dlg is typed Object, the property sets below are late-bound, which needs
            ' Option Strict Off.
            Dim dlg As Object = Activator.CreateInstance(GetType(WebPlayer).Assembly.GetType("MimeVex.Web.UI.MediaObjects.WebPlayerDesigner"), True)
            dlg.PlayerType = player.PlayerType
            dlg.Volume = player.Volume
            dlg.WillLoop = player.WillLoop
            dlg.MediaUrl = player.MediaUrl
            ' Width and Height are Units whose Value is a Double, and CInt rounds it to whole
            ' pixels.
            dlg.PlayerSize = New System.Drawing.Size(CInt(player.Width.Value), CInt(player.Height.Value))
            Dim result As System.Windows.Forms.DialogResult
            ' While the dialog is open, the test checks that the URL box shows the player's URL.
            ' It then changes loop, volume and player type and clicks the named button.
            WithDialog("WebPlayerDesigner", Sub(f)
                                                Assert.Equal(player.MediaUrl, Find(Of System.Windows.Forms.TextBox)(f, Nothing).Text)
                                                Find(Of System.Windows.Forms.CheckBox)(f, "Loop").Checked = True
                                                Find(Of System.Windows.Forms.TrackBar)(f, Nothing).Value = 80
                                                Find(Of System.Windows.Forms.ComboBox)(f, Nothing).SelectedItem = WebPlayer.TypeOfPlayer.Flash_Player_5
                                                Find(Of System.Windows.Forms.Button)(f, button).PerformClick()
                                            End Sub, Sub() result = CType(dlg.ShowDialog(), System.Windows.Forms.DialogResult))
            ' OK must answer DialogResult.OK; any other button name is expected to answer Cancel.
            Assert.Equal(If(button = "OK", System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.Cancel), result)
            Return dlg
        End Function

        <Fact> Public Sub DialogShowsAndReturnsThePlayerValues()
            ' After OK the dialog holds the edits made in the form, while MediaUrl and the 300 by
            ' 200 size come back as they were filled in.
            Dim d As Object = EditWith(New WebPlayer With {.MediaUrl = "a.wmv", .Volume = 20, .Width = 300, .Height = 200}, "OK")
            Assert.True(d.WillLoop)
            Assert.Equal(80, d.Volume)
            Assert.Equal(WebPlayer.TypeOfPlayer.Flash_Player_5, d.PlayerType)
            Assert.Equal("a.wmv", d.MediaUrl)
            Assert.Equal(New System.Drawing.Size(300, 200), d.PlayerSize)
        End Sub

        <Fact> Public Sub CancelAnswersCancel()
            ' The only check is inside EditWith: the Cancel button must answer
            ' DialogResult.Cancel.
            EditWith(New WebPlayer With {.MediaUrl = "a.wmv"}, "Cancel")
        End Sub

        ''' <summary>
        ''' One object serves as the descriptor context, the service provider and the editor
        ''' service. GetService returns Me for any type, so the editor's request for an
        ''' IWindowsFormsEditorService gets this class's ShowDialog. Container and Instance stay
        ''' Nothing.
        ''' </summary>
        Private Class EditorContext
            Implements System.ComponentModel.ITypeDescriptorContext, IServiceProvider, System.Windows.Forms.Design.IWindowsFormsEditorService
            Public Answer As String
            Public HelpShown As Boolean
            Public ReadOnly Property Container As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
            Public ReadOnly Property Instance As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
            Public ReadOnly Property PropertyDescriptor As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
                Get
                    Return System.ComponentModel.TypeDescriptor.GetProperties(GetType(WebPlayer))("MediaUrl")
                End Get
            End Property
            Public Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged
            End Sub
            ''' <summary>
            ''' True allows the editor to go ahead with the change.
            ''' </summary>
            Public Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging
                Return True
            End Function
            Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
                Return Me
            End Function
            Public Sub CloseDropDown() Implements System.Windows.Forms.Design.IWindowsFormsEditorService.CloseDropDown
            End Sub
            Public Sub DropDownControl(ByVal control As System.Windows.Forms.Control) Implements System.Windows.Forms.Design.IWindowsFormsEditorService.DropDownControl
            End Sub
            ''' <summary>
            ''' Inside the file dialog the test clicks Help and records whether a visible HelpViewer
            ''' form is owned by it. It then types Answer and clicks OK. The result returned is
            ''' whatever the dialog ended with.
            ''' </summary>
            Public Function ShowDialog(ByVal dialog As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult Implements System.Windows.Forms.Design.IWindowsFormsEditorService.ShowDialog
                WithDialog("FileReferenceEditor", Sub(f)
                                                      Find(Of System.Windows.Forms.Button)(f, "Help").PerformClick()
                                                      HelpShown = f.OwnedForms.Any(Function(o) o.GetType().Name = "HelpViewer" AndAlso o.Visible)
                                                      Find(Of System.Windows.Forms.TextBox)(f, Nothing).Text = Answer
                                                      Find(Of System.Windows.Forms.Button)(f, "OK").PerformClick()
                                                  End Sub, Sub() dialog.ShowDialog())
                Return dialog.DialogResult
            End Function
        End Class

        <Fact> Public Sub MediaUrlEditorOpensHelpAndReturnsTheTypedReference()
            ' The editor is the one attached to WebPlayer's MediaUrl property, found through
            ' TypeDescriptor.
            Dim editor As System.Drawing.Design.UITypeEditor = CType(System.ComponentModel.TypeDescriptor.GetProperties(GetType(WebPlayer))("MediaUrl").GetEditor(GetType(System.Drawing.Design.UITypeEditor)), System.Drawing.Design.UITypeEditor)
            Dim ctx As New EditorContext With {.Answer = "media/song.mp3"}
            ' The old value is "old.wmv", and the value returned must be the reference typed in
            ' the dialog.
            Assert.Equal("media/song.mp3", editor.EditValue(ctx, ctx, "old.wmv"))
            Assert.True(ctx.HelpShown)
        End Sub
    End Class
End Namespace

Namespace WebMisc

    ''' <summary>Sets the player from the query: type, version, url, text, stretch.</summary>
    Public Class PlayerPage
        Inherits System.Web.UI.Page

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ' The page must contain a WebPlayer with id "player".
            Dim p As Web.UI.MediaObjects.WebPlayer = CType(FindControl("player"), Web.UI.MediaObjects.WebPlayer)
            ' url and type are required. Enum.Parse throws on a missing or unknown type name.
            p.MediaUrl = Request.QueryString("url")
            p.PlayerType = CType([Enum].Parse(GetType(Web.UI.MediaObjects.WebPlayer.TypeOfPlayer), Request.QueryString("type")), Web.UI.MediaObjects.WebPlayer.TypeOfPlayer)
            ' version, text and stretch are optional. For stretch, its presence alone sets
            ' StretchToFit.
            If Request.QueryString("version") IsNot Nothing Then
                p.PlayerVersion = CType([Enum].Parse(GetType(Web.UI.MediaObjects.WebPlayer.VersionOfAutoPlayer), Request.QueryString("version")), Web.UI.MediaObjects.WebPlayer.VersionOfAutoPlayer)
            End If
            If Request.QueryString("text") IsNot Nothing Then p.DisplayText = Request.QueryString("text")
            If Request.QueryString("stretch") IsNot Nothing Then p.StretchToFit = True
        End Sub
    End Class

End Namespace

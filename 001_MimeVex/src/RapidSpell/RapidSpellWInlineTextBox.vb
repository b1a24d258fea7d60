' Renders an ASP.NET text box as an iframe-based inline editor when the requesting browser passes
' a capability check, and as a plain text box otherwise. OnInit sets a default size, runs the
' browser check and registers the shared client script blocks. Render later reads the stored
' compatibleBrowser flag, so the check must run first. In the inline path, Render writes an iframe
' and then a script that appends a keys/values configuration object to the client array
' rsw_config. It then hides the original text box, which the base render still emits.
' colorToHTMLCode turns server colors into the hex strings that this configuration carries.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI

Namespace RapidSpell

    <ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.RapidSpellWInlineTextBox.bmp")> _
    Public Class RapidSpellWInlineTextBox
        Inherits TextBox
        ''' <summary>
        ''' When True, Render skips the iframe path even for a compatible browser.
        ''' </summary>
        Private _forceDownLevelOnly As Boolean = False
        ''' <summary>
        ''' Set only by setBrowserCompatibility during OnInit; it stays False when no page or
        ''' request is available, so the plain text box is rendered.
        ''' </summary>
        Private compatibleBrowser As Boolean

        ''' <summary>
        ''' Whether to force the control to work as if the client browser is 'down-level'.
        ''' </summary>
        <Category("Behavior"), Description("Whether to force the control to work as if the client browser is 'down-level'.")> _
        <PersistenceMode(PersistenceMode.Attribute)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <NotifyParentProperty(True)> _
        Public Overridable Property ForceDownLevelOnly() As Boolean
            Get
                Return Me._forceDownLevelOnly
            End Get
            Set(ByVal Value As Boolean)
                Me._forceDownLevelOnly = Value
            End Set
        End Property

        ''' <summary>
        ''' Convert a System.Drawing.Color to the html code eg. "#00A0BB"
        ''' </summary>
        ''' <param name="c">Color to convert to code</param>
        ''' <returns>string html code</returns>
        Public Shared Function colorToHTMLCode(ByVal c As Color) As String
            ' Alpha is dropped and only red, green and blue are encoded, in lowercase because
            ' intToHex uses Convert.ToString with base 16; for example R=0, G=160, B=187 gives
            ' "#00a0bb".
            Dim htmlCode As String = "#"
            Return htmlCode + intToHex(c.R) + intToHex(c.G) + intToHex(c.B)
        End Function
        Private Shared Function intToHex(ByVal i As Integer) As String
            ' Single-digit results are padded so each channel takes two characters, e.g. 10
            ' becomes "a" and then "0a", while 255 stays "ff".
            Dim hex As String = Convert.ToString(i, 16)
            If hex.Length = 1 Then
                hex = "0" + hex
            End If
            Return hex
        End Function

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            ' Unset sizes default to 155 by 22 pixels, and these values then flow into both the
            ' iframe style and the client configuration.
            If Me.Width = System.Web.UI.WebControls.Unit.Empty Then Me.Width = New Unit(155, UnitType.Pixel)
            If Me.Height = System.Web.UI.WebControls.Unit.Empty Then Me.Height = New Unit(22, UnitType.Pixel)

            ' Must run before Render, which reads compatibleBrowser to choose between the inline
            ' and plain output.
            setBrowserCompatibility()
            ' Each block is checked under a fixed key before it is registered, so several of these
            ' controls on one page share a single copy of every include.
            If Not Page.IsClientScriptBlockRegistered("rsw_TB_includes") Then Page.RegisterClientScriptBlock("rsw_TB_includes", JSProv.rsw_TB_includes) 'styles rsw_TB_border
            If (Not Page.IsClientScriptBlockRegistered("rsw_INLINE_includes")) Then Page.RegisterClientScriptBlock("rsw_INLINE_includes", JSProv.rsw_INLINE_includes(Page)) 'the JS code to make it work inline (must be set up client side to use visual events such as onreadystatechange)
            If Not Page.IsClientScriptBlockRegistered("rsw_CSS_includes") Then Page.RegisterClientScriptBlock("rsw_CSS_includes", JSProv.rsw_CSS_includes(Page))
            If Not Page.IsClientScriptBlockRegistered("rsw_includes") Then Page.RegisterClientScriptBlock("rsw_includes", JSProv.rsw_includes) 'the wrapper javascript (has the loader and config array)

            MyBase.OnInit(e)
        End Sub

        Protected Overrides Sub Render(ByVal output As HtmlTextWriter)

            ' Password boxes, a forced down-level setting or an incompatible browser go straight
            ' to the base render and produce an ordinary text box.
            If (compatibleBrowser) AndAlso (Me.TextMode <> TextBoxMode.Password) AndAlso (Not (Me.ForceDownLevelOnly)) Then

                'basic render
                Dim multiline As Boolean = True
                Dim RS_class As String = ""
                ' Password was excluded above, so only MultiLine or SingleLine reach this test;
                ' multiline starts as True in case neither branch matches.
                If Me.TextMode = TextBoxMode.MultiLine Then 'multiline (vs. true multiline)
                    multiline = True
                    RS_class = "RS_MultiLineTB"
                ElseIf Me.TextMode = TextBoxMode.SingleLine Then 'singleline
                    multiline = False
                    RS_class = "RS_SingleLineTB"
                End If

                ' Disabled controls get a suffixed class name, e.g. "RS_SingleLineTB_Disabled".
                If (Not Me.Enabled) Then RS_class += "_Disabled"

                'font shenanigans
                Dim fontBold As String = "bold"
                If Not Me.Font.Bold Then fontBold = "normal"
                Dim fontItalic As String = "italic"
                If Not Me.Font.Italic Then fontItalic = "normal"
                Dim fontName As String
                If Me.Font.Name Is Nothing Then
                    fontName = ""
                Else
                    fontName = Me.Font.Name
                End If

                'font decorations
                Dim fontTextDecoration As New StringBuilder
                ' Builds a space-separated CSS text-decoration list, e.g. underline plus strikeout
                ' gives "underline line-through"; with no flag set it becomes "none".
                If Me.Font.Overline Then fontTextDecoration.Append("overline")
                If Me.Font.Underline Then
                    If fontTextDecoration.Length > 0 Then fontTextDecoration.Append(" ")
                    fontTextDecoration.Append("underline")
                End If
                If Me.Font.Strikeout Then
                    If fontTextDecoration.Length > 0 Then fontTextDecoration.Append(" ")
                    fontTextDecoration.Append("line-through")
                End If
                If fontTextDecoration.Length = 0 Then fontTextDecoration.Append("none")

                'font names (families)
                Dim fontAllNames As New StringBuilder
                ' Joins the font family list with commas, e.g. "Arial,Verdana"; an empty list
                ' yields an empty string.
                For Each fontN As String In Me.Font.Names
                    If fontAllNames.Length > 0 Then fontAllNames.Append(",")
                    fontAllNames.Append(fontN)
                Next

                'make the iframe
                Dim ifID As String = Me.ClientID + "_IF"
                ' The iframe id is the client id plus "_IF", the same value as ifID, which is sent
                ' as elementID in the configuration so the client script can find this frame.
                Dim iframe As New StringBuilder("<iframe id=""" + Me.ClientID + "_IF""")

                'copy attributes (except for style)
                For Each att As String In Me.Attributes.Keys
                    ' Every attribute except style, matched case-insensitively, is copied verbatim
                    ' onto the iframe; the style is rebuilt below instead.
                    If att.ToLower <> "style" Then iframe.Append(" " + att + "=""" + Me.Attributes(att) + """")
                Next

                'set the iframe style and src
                iframe.Append(" src='" + Globals.resourceURL(Page, "blank.html") + "' style=""border:1px solid #7F9DB9; ")
                iframe.Append("height:" + Me.Height.ToString + ";")
                iframe.Append("width:" + Me.Width.ToString + ";")
                ' For each of TOP, LEFT and Z-INDEX the uppercase key is checked before the
                ' lowercase one, so at most one value per property is written.
                If Me.Style("TOP") IsNot Nothing Then
                    iframe.Append("TOP:" + Me.Style("TOP").ToString + ";")
                ElseIf Me.Style("top") IsNot Nothing Then
                    iframe.Append("TOP:" + Me.Style("top").ToString + ";")
                End If
                If Me.Style("LEFT") IsNot Nothing Then
                    iframe.Append("LEFT:" + Me.Style("LEFT").ToString + ";")
                ElseIf Me.Style("left") IsNot Nothing Then
                    iframe.Append("LEFT:" + Me.Style("left").ToString + ";")
                End If
                If Me.Style("Z-INDEX") IsNot Nothing Then
                    iframe.Append("Z-INDEX:" + Me.Style("Z-INDEX").ToString + ";")
                ElseIf Me.Style("z-index") IsNot Nothing Then
                    iframe.Append("Z-INDEX:" + Me.Style("z-index").ToString + ";")
                End If
                iframe.Append("""")

                iframe.Append(" frameborder=0></iframe>")
                output.Write(iframe.ToString)

                'Js initial configuration
                iframe = New StringBuilder("<script type='text/javascript'>rsw_config[rsw_config.length] = ")
                ' Keys and values are matched by position: each key added under a condition here
                ' has a value added under the same condition below, and both lists must keep the
                ' same order.
                iframe.Append("{keys:[""elementID"",""enabled"",""multiline"", ""ifDoc.body.className"",")
                iframe.Append("""iframe.style.height"",")
                iframe.Append("""iframe.style.width"",")
                ' Position is not written into the iframe style above and reaches the client only
                ' through this configuration.
                If Me.Style("POSITION") IsNot Nothing OrElse Me.Style("position") IsNot Nothing Then iframe.Append("""iframe.style.position"",")
                If Me.Style("TOP") IsNot Nothing OrElse Me.Style("top") IsNot Nothing Then iframe.Append("""iframe.style.top"",")
                If Me.Style("LEFT") IsNot Nothing OrElse Me.Style("left") IsNot Nothing Then iframe.Append("""iframe.style.left"",")
                If Me.Style("Z-INDEX") IsNot Nothing OrElse Me.Style("z-index") IsNot Nothing Then iframe.Append("""iframe.style.zIndex"",")
                iframe.Append("""ifDoc.body.style.backgroundColor"",")
                If (Not Me.BorderColor.Equals(Color.Empty)) Then iframe.Append("""iframe.style.borderColor"",")
                iframe.Append("""maxlength"",")
                iframe.Append("""ifDoc.body.style.color"",")
                If Me.BorderStyle <> BorderStyle.NotSet Then iframe.Append("""iframe.style.borderStyle"",")
                If Not Me.BorderWidth.Equals(Unit.Empty) Then iframe.Append("""iframe.style.borderWidth"",")
                iframe.Append("""ifDoc.body.style.fontSize"",")
                iframe.Append("""ifDoc.body.style.fontWeight"",")
                iframe.Append("""ifDoc.body.style.fontStyle"",")
                iframe.Append("""ifDoc.body.style.fontFamily"",")
                iframe.Append("""ifDoc.body.style.textDecoration""],")
                ' Shrinks the control's own height by one unit before it becomes the configuration
                ' value, e.g. 22px becomes 21px. The iframe tag above already used the original
                ' height, and the base render of the hidden text box gets the shortened one.
                Me.Height = New Unit(Me.Height.Value - 1, Me.Height.Type)
                iframe.Append(" values:[""")
                iframe.Append(ifID)
                ' The first three values are plain JavaScript literals: the iframe id string, then
                ' enabled, which is true only when the control is Enabled and not ReadOnly, and
                ' then the multiline flag.
                iframe.Append("""," + (Me.Enabled AndAlso Not Me.ReadOnly).ToString.ToLower + ",")
                iframe.Append(multiline.ToString.ToLower)
                ' From here on, each value is a double-quoted string that holds a single-quoted
                ' one, e.g. "'RS_MultiLineTB'".
                iframe.Append(",""'" + RS_class + "'""")
                iframe.Append(",""'" + Me.Height.ToString + "'""")
                iframe.Append(",""'" + Me.Width.ToString + "'""")
                If Me.Style("POSITION") IsNot Nothing Then
                    iframe.Append(",""'" + Me.Style("POSITION") + "'""")
                ElseIf Me.Style("position") IsNot Nothing Then
                    iframe.Append(",""'" + Me.Style("position") + "'""")
                End If
                If Me.Style("TOP") IsNot Nothing Then
                    iframe.Append(",""'" + Me.Style("TOP").ToString + "'""")
                ElseIf Me.Style("top") IsNot Nothing Then
                    iframe.Append(",""'" + Me.Style("top").ToString + "'""")
                End If
                If Me.Style("LEFT") IsNot Nothing Then
                    iframe.Append(",""'" + Me.Style("LEFT").ToString + "'""")
                ElseIf Me.Style("left") IsNot Nothing Then
                    iframe.Append(",""'" + Me.Style("left").ToString + "'""")
                End If
                If Me.Style("Z-INDEX") IsNot Nothing Then
                    iframe.Append(",""'" + Me.Style("Z-INDEX").ToString + "'""")
                ElseIf Me.Style("z-index") IsNot Nothing Then
                    iframe.Append(",""'" + Me.Style("z-index").ToString + "'""")
                End If
                ' An unset background falls back to white, "#ffffff".
                If Me.BackColor.Equals(Color.Empty) Then
                    iframe.Append(",""'" + colorToHTMLCode(Color.White) + "'""")
                Else
                    iframe.Append(",""'" + colorToHTMLCode(Me.BackColor) + "'""")
                End If
                ' Border color, style and width are emitted only when set, matching their
                ' conditional keys above.
                If Not Me.BorderColor.Equals(Color.Empty) Then iframe.Append(",""'" + colorToHTMLCode(Me.BorderColor) + "'""")
                iframe.Append(",""'" + Me.MaxLength.ToString + "'""")
                ' Fore color is always sent; an empty color has zero channels and encodes as
                ' "#000000".
                iframe.Append(",""'" + colorToHTMLCode(Me.ForeColor) + "'""")
                If Me.BorderStyle <> BorderStyle.NotSet Then iframe.Append(",""'" + Me.BorderStyle.ToString + "'""")
                If Not Me.BorderWidth.Equals(Unit.Empty) Then iframe.Append(",""'" + Me.BorderWidth.ToString + "'""")
                iframe.Append(",""'" + Me.Font.Size.ToString + "'""")
                iframe.Append(",""'" + fontBold + "'""")
                iframe.Append(",""'" + fontItalic + "'""")
                iframe.Append(",""'" + fontAllNames.ToString + "'""")
                iframe.Append(",""'" + fontTextDecoration.ToString + "'""")
                iframe.Append("]};</script>")
                output.WriteLine(iframe.ToString)
                ' Hides the text box so only the iframe shows; the base render below still writes
                ' the text box markup, carrying this style.
                Me.Style("display") = "none"
            End If

            MyBase.Render(output)
        End Sub

        ''' <summary>
        ''' Determines whether this browser can support DHTML.
        ''' </summary>
        Private Sub setBrowserCompatibility()
            ' Without a page or request the flag keeps its default of False.
            If Not Me.Page Is Nothing Then
                If Not Me.Page.Request Is Nothing Then
                    Try
                        'Get a BrowserCapabilities object to test for
                        'browser capabilities.
                        Dim bc As HttpBrowserCapabilities = Page.Request.Browser
                        'Check for the existence of the MSDomVersion property, 
                        'which distinguishes  legitimate Internet Explorer versions.
                        If bc.MSDomVersion.Major > 0 Then
                            'See whether the browser supports script, ActiveX controls, and 
                            'cookies. This check assures that the browser is MS Internet 
                            'Explorer 4.0 or higher.coreversion
                            Dim ecma As Boolean = (bc.EcmaScriptVersion.CompareTo(New Version(1, 2)) >= 0)
                            ' The browser qualifies only if all three tests pass: ECMAScript 1.2
                            ' or later, a DOM major version of at least 4, and a version that is
                            ' either above 5 or is 5 with a minor version of at least 0.5.
                            Dim domVersion As Boolean = (bc.MSDomVersion.Major >= 4)
                            Dim coreversionOK As Boolean = (bc.MajorVersion > 5) OrElse (bc.MajorVersion = 5 AndAlso bc.MinorVersion >= 0.5)

                            If (ecma) AndAlso (domVersion) AndAlso (coreversionOK) Then
                                Me.compatibleBrowser = True
                            Else
                                Me.compatibleBrowser = False
                            End If
                        Else
                            'Determine browser
                            'IE and Moz both have "compatible" in their user agent string.
                            Dim UserAgent As String = Page.Request.Headers("user-agent").ToLower()

                            ' A user agent containing "compatible" is treated as incompatible. A
                            ' missing header makes ToLower throw, and the catch then sets the flag
                            ' to False.
                            If (UserAgent.IndexOf("compatible") = -1) Then 'not IE 
                                'assume Mozilla/Firebird/Netscape 6 or higher

                                'for Moz the BrowserType returns MOZILLA, so we need to check the user agent
                                'we're looking for something like rv1.3
                                Dim foundit As Boolean = False
                                ' Scans the space-separated tokens for ones starting with "rv:";
                                ' any qualifying token sets the flag, and a later token cannot
                                ' clear it.
                                For Each substring As String In UserAgent.Split(New Char() {" "c})
                                    If (substring.StartsWith("rv:")) Then
                                        ' Drops the token's last character and the prefix, e.g.
                                        ' "rv:1.7.5)" becomes "1.7.5"; a trailing beta marker is
                                        ' then stripped, so "rv:1.4b)" gives "1.4".
                                        Dim ver As String = substring.Substring(0, substring.Length - 1).Replace("rv:", "")
                                        If ver.EndsWith("b") OrElse ver.EndsWith("B") Then ver = ver.Substring(0, ver.Length - 1)
                                        ' A string that doesn't parse as a Version throws here and
                                        ' the catch marks the browser incompatible; otherwise
                                        ' versions of 1.3 and above qualify.
                                        Dim uaVer As New Version(ver)
                                        If uaVer.CompareTo(New Version(1, 3)) >= 0 Then
                                            Me.compatibleBrowser = True
                                            foundit = True
                                        End If
                                    End If
                                Next
                                If Not (foundit) Then
                                    Me.compatibleBrowser = False
                                End If
                            Else
                                Me.compatibleBrowser = False
                            End If
                        End If
                    Catch anyException As Exception
                        'unknown or old browser
                        Me.compatibleBrowser = False
                    End Try
                End If
            End If
        End Sub

    End Class
End Namespace

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Resources
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.Processer

    ''' <summary>
    ''' Component that displays a Progress bar supporting horizontal/vertical/bottom-top/top-bottom layout
    ''' </summary>
    <ToolboxBitmap(GetType(WebControl), "Ico.TextProgressor.bmp") _
        , ToolboxData("<{0}:TextProgressor runat=server></{0}:TextProgressor>") _
        , Description("Progressor with customizable text inside.") _
        , DefaultProperty("Text")> _
    Public Class TextProgressor : Inherits Progressor

#Region "Const"
        ''' <summary>
        ''' The "#wp_percent#" token is replaced with a percentage in the designer; "#wp_progress#"
        ''' is the other token handled there.
        ''' </summary>
        Private Const DEFAULT_TEXT As String = "#wp_percent#%"
        Private Const DEFAULT_TEXT_ALIGN As Align = Align.Center
        Private Const DEFAULT_TEXT_STYLE As String = "font-family: Serif,Arial,Sans-Serif; font-weight:bold; font-size:14px; line-height:16px;"
        Private Const DEFAULT_TEXT_VALIGN As VAlign = VAlign.Middle
        ''' <summary>
        ''' Resource keys; loadScript reads each one into the matching script_ field.
        ''' </summary>
        Private Const KEY_WP_ADVANCE As String = "wp_advance"
        Private Const KEY_WP_CREATE As String = "wp_create"
        Private Const KEY_WP_CREATE_DESIGNER As String = "wp_create_designer"
        Private Const KEY_WP_CREATE_NS4 As String = "wp_create_ns4"
        Private Const KEY_WP_END As String = "wp_end"
        Private Const KEY_WP_LIB As String = "wp_lib"
        Private Const KEY_WP_LIB_NS4 As String = "wp_lib_ns4"
        Private Const KEY_WP_RESET As String = "wp_reset"
        Private Const KEY_WP_START As String = "wp_start"
        ''' <summary>
        ''' Joined to the class namespace to form the resource base name.
        ''' </summary>
        Private Const RESOURCE_NAME As String = "TextProgressor"
#End Region

#Region "Fields"
        ''' <summary>
        ''' These are ReadOnly fields rather than Const because a Color structure cannot be a
        ''' constant.
        ''' </summary>
        Private ReadOnly DEFAULT_FG_COLOR As Color = Color.Navy
        Private ReadOnly DEFAULT_TEXT_COLOR As Color = Color.Yellow

        Private _fgColor As Color = DEFAULT_FG_COLOR
        ''' <summary>
        ''' Script templates loaded per instance in the constructor. Each holds ${...} placeholders
        ''' that StringBuilder.Replace fills in before writing.
        ''' </summary>
        Protected script_wp_advance As String
        Protected script_wp_create As String
        Protected script_wp_create_designer As String
        Protected script_wp_create_ns4 As String
        Protected script_wp_end As String
        Protected script_wp_lib As String
        Protected script_wp_lib_ns4 As String
        Protected script_wp_reset As String
        Protected script_wp_start As String
        Private _text As String = DEFAULT_TEXT
        Private _textAlign As Align = TextProgressor.DEFAULT_TEXT_ALIGN
        Private _textColor As Color = DEFAULT_TEXT_COLOR
        Private _textStyle As String = TextProgressor.DEFAULT_TEXT_STYLE
        Private _textVAlign As VAlign = DEFAULT_TEXT_VALIGN
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Templates are loaded here, so Render and the action methods find them ready. Failures
        ''' are recorded in initError instead of being thrown.
        ''' </summary>
        Public Sub New()
            '
            'Load script
            '
            loadScript()
        End Sub
#End Region

#Region "Method Overrides"
        ''' <summary>
        ''' Overrides Progressor.AdvanceTo
        ''' </summary>
        ''' <param name="progress">Progress amount</param>
        ''' <remarks></remarks>
        Public Overrides Sub AdvanceTo(ByVal progress As Integer)
            ' AdvanceTo, both End overloads, Reset and Start all do nothing until Render has
            ' written the create and lib scripts and set hasCreated. They only take effect after
            ' the control has rendered.
            If Not hasCreated Then
                Exit Sub
            End If
            '
            'Set progress amount
            '
            If progress > MaxProgress Then
                ' Values above MaxProgress either wrap or clamp. With MaxProgress 100, 250 becomes
                ' 50 when Revolve is set and 100 otherwise. Exactly 100 and negative values pass
                ' through unchanged. A MaxProgress of zero with Revolve set makes the Mod throw,
                ' and this happens outside the Try.
                If Revolve Then
                    m_progress = progress Mod MaxProgress
                Else
                    m_progress = MaxProgress
                End If
            Else
                m_progress = progress
            End If
            '
            'Generate script
            '
            Dim script As New StringBuilder(script_wp_advance)
            script.Replace("${id}", Me.ClientID)
            ' Fills the placeholder from the progress property rather than the raw argument.
            script.Replace("${progress}", Me.progress.ToString)
            Try
                '
                'Write script to client
                '
                HttpContext.Current.Response.Buffer = False
                Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                writeScript(writer, script.ToString)
                writer.Flush()
            Catch
                'Supress errors
            End Try
        End Sub

        ''' <summary>
        ''' Encode Progressor.Align enumeration into JavaScript text alignment string
        ''' </summary>
        ''' <param name="align"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function encodeAlign(ByVal align As Align) As String
            ' Every value other than Left and Right, including Center, maps to "center".
            Select Case align
                Case MimeVex.Web.UI.Processer.Align.Left
                    Return "left"
                Case MimeVex.Web.UI.Processer.Align.Right
                    Return "right"
                Case Else
                    Return "center"
            End Select
        End Function

        ''' <summary>
        ''' Encode Progressor.VAlign enumeration into JavaScript text alignment string
        ''' </summary>
        ''' <param name="vAlign"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function encodeVAlign(ByVal vAlign As VAlign) As String
            ' Every value other than Top and Bottom maps to "middle".
            Select Case vAlign
                Case MimeVex.Web.UI.Processer.VAlign.Top
                    Return "top"
                Case MimeVex.Web.UI.Processer.VAlign.Bottom
                    Return "bottom"
                Case Else
                    Return "middle"
            End Select
        End Function

        ''' <summary>
        ''' Overrides Progressor.[End]
        ''' </summary>
        ''' <param name="hide">Whether the Progressor is hidden at End event.</param>
        ''' <remarks></remarks>
        Public Overrides Sub [End](ByVal hide As Boolean)
            If Not hasCreated Then
                Exit Sub
            End If
            '
            'Set progress to maximum
            '
            m_progress = MaxProgress
            '
            'Generate script
            '
            Dim script As New StringBuilder(script_wp_end)
            ' forward is false and the URL empty, so this overload only finishes the bar; hide
            ' decides the remaining flag.
            script.Replace("${id}", Me.ClientID)
            script.Replace("${forward}", encodeBool(False))
            script.Replace("${forwardurl}", "")
            script.Replace("${hide}", encodeBool(hide))
            Try
                '
                'Write script to client
                '
                HttpContext.Current.Response.Buffer = False
                Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                writeScript(writer, script.ToString)
                writer.Flush()
            Catch
                'Supress errors
            End Try
        End Sub

        ''' <summary>
        ''' Overrides Progressor.[End]
        ''' </summary>
        ''' <param name="forwardURL">URL of forwarded page</param>
        ''' <remarks></remarks>
        Public Overrides Sub [End](ByVal forwardURL As String)
            If Not hasCreated Then
                Exit Sub
            End If
            '
            'Set progress to maximum
            '
            m_progress = MaxProgress
            '
            'Generate script
            '
            Dim script As New StringBuilder(script_wp_end)
            script.Replace("${id}", Me.ClientID)
            ' forward is true, a Nothing URL becomes an empty string, and hide is always false in
            ' this overload.
            script.Replace("${forward}", encodeBool(True))
            script.Replace("${forwardurl}", If(forwardURL Is Nothing, "", forwardURL))
            script.Replace("${hide}", encodeBool(False))
            Try
                '
                'Write script to client
                '
                HttpContext.Current.Response.Buffer = False
                Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                writeScript(writer, script.ToString)
                writer.Flush()
            Catch
                'Supress errors
            End Try
        End Sub

        ''' <summary>
        ''' Load script from embedded resource files
        ''' </summary>
        Private Sub loadScript()
            Try
                ' The resources are loaded from the executing assembly under the class namespace
                ' plus ".TextProgressor". GetString returns Nothing for a missing key. A missing
                ' resource set throws; its message goes into initError, and every field after the
                ' failing read stays Nothing.
                Dim rm As ResourceManager = New ResourceManager(GetType(TextProgressor).Namespace + "." + RESOURCE_NAME, Reflection.Assembly.GetExecutingAssembly)
                script_wp_create_designer = rm.GetString(KEY_WP_CREATE_DESIGNER)
                script_wp_create = rm.GetString(KEY_WP_CREATE)
                script_wp_create_ns4 = rm.GetString(KEY_WP_CREATE_NS4)
                script_wp_lib = rm.GetString(KEY_WP_LIB)
                script_wp_lib_ns4 = rm.GetString(KEY_WP_LIB_NS4)
                script_wp_advance = rm.GetString(KEY_WP_ADVANCE)
                script_wp_start = rm.GetString(KEY_WP_START)
                script_wp_reset = rm.GetString(KEY_WP_RESET)
                script_wp_end = rm.GetString(KEY_WP_END)
            Catch ex As System.Exception
                initError += ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Overrides Progressor.Render
        ''' </summary>
        ''' <param name="writer"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            '
            'Exit if error
            '
            If Me.initError.Length > 0 Then
                ' The error text is written in place of the markup. hasCreated stays false, so
                ' every action method remains a no-op.
                writer.Write(Me.initError)
                writer.Flush()
                Exit Sub
            End If
            '
            'Theoretical size of the inner filler area
            '
            Dim innerWidth As Integer = Width - 2 * BorderWidth
            ' The border is subtracted from both sides of each dimension: Width 200 with
            ' BorderWidth 2 gives 196, and height works the same way.
            Dim innerHeight As Integer = Height - 2 * BorderWidth
            ' The filler's width, height, left and top offsets; only the designer branch uses
            ' them.
            Dim iw, ih, il, it As Integer
            If isInDesigner Then
                '
                'Fake the progress layout for Designer
                '
                Dim script As New StringBuilder(script_wp_create_designer)
                ' The designer fakes progress as a DEFAULT_PERCENT_DESIGNER fraction of
                ' MaxProgress, while the percent shown in the text is fixed at 25.
                m_progress = CInt(Fix(DEFAULT_PERCENT_DESIGNER * MaxProgress))
                Dim text As String
                Dim percent As Integer = 25
                If Layout = Layout.Horizontal Then
                    ' Fix truncates. For a fraction of 0.25 and an innerWidth of 198, iw is 49,
                    ' and a reversed direction puts il at 149.
                    iw = CInt(Fix(DEFAULT_PERCENT_DESIGNER * innerWidth))
                    ih = innerHeight
                    it = 0
                    ' TopDown and LeftToRight anchor the filler at the origin; any other Direction
                    ' anchors it at the far edge.
                    If Direction = Direction.TopDown OrElse Direction = Direction.LeftToRight Then
                        il = 0
                    Else
                        il = innerWidth - iw
                    End If
                Else
                    ih = CInt(Fix(DEFAULT_PERCENT_DESIGNER * innerHeight))
                    iw = innerWidth
                    il = 0
                    If Direction = Direction.TopDown OrElse Direction = Direction.LeftToRight Then
                        it = 0
                    Else
                        it = innerHeight - ih
                    End If
                End If
                ' The designer inserts the text raw, while the live lib script passes it through
                ' encodeJs.
                text = If(Me._text Is Nothing, "", Me._text.Replace("#wp_percent#", percent.ToString).Replace("#wp_progress#", Me.progress.ToString))
                script.Replace("${id}", Me.ClientID)
                script.Replace("${width}", Width.ToString)
                script.Replace("${height}", Height.ToString)
                script.Replace("${borderwidth}", BorderWidth.ToString)
                script.Replace("${innerwidth}", innerWidth.ToString)
                script.Replace("${innerheight}", innerHeight.ToString)
                script.Replace("${it}", it.ToString)
                script.Replace("${il}", il.ToString)
                script.Replace("${iw}", iw.ToString)
                script.Replace("${ih}", ih.ToString)
                script.Replace("${bgcolor}", encodeColor(BgColor))
                script.Replace("${bordercolor}", encodeColor(BorderColor))
                script.Replace("${fgcolor}", encodeColor(FgColor))
                script.Replace("${textalign}", encodeAlign(_textAlign))
                script.Replace("${textvalign}", encodeVAlign(_textVAlign))
                script.Replace("${textstyle}", _textStyle)
                script.Replace("${textcolor}", encodeColor(_textColor))
                script.Replace("${text}", text)
                writer.Write(script.ToString)
                writer.Flush()
                '
                'Exit after writting HTML to Designer
                '
                Exit Sub
            ElseIf isAncient Then
                '
                'Draw gif for V3 older browser and exit sub
                '
                writeAltImageScript(writer)
                ' Browsers flagged as ancient get only the alternate image, and hasCreated stays
                ' false.
                Exit Sub
            End If
            If Not hasCreated Then
                '
                'Write HTML and script if HTML and script have not been registered yet
                '
                Dim create As StringBuilder
                Dim [lib] As StringBuilder
                ' NS4 browsers get their own pair of create and lib templates.
                If isNS4 Then
                    create = New StringBuilder(script_wp_create_ns4)
                    [lib] = New StringBuilder(script_wp_lib_ns4)
                Else
                    create = New StringBuilder(script_wp_create)
                    [lib] = New StringBuilder(script_wp_lib)
                End If
                create.Replace("${id}", Me.ClientID)
                create.Replace("${width}", Width.ToString)
                create.Replace("${height}", Height.ToString)
                create.Replace("${borderwidth}", BorderWidth.ToString)
                create.Replace("${innerwidth}", innerWidth.ToString)
                create.Replace("${innerheight}", innerHeight.ToString)
                create.Replace("${bgcolor}", encodeColor(BgColor))
                create.Replace("${bordercolor}", encodeColor(BorderColor))
                create.Replace("${fgcolor}", encodeColor(FgColor))
                [lib].Replace("${id}", Me.ClientID)
                [lib].Replace("${innerwidth}", innerWidth.ToString)
                [lib].Replace("${innerheight}", innerHeight.ToString)
                [lib].Replace("${textalign}", encodeAlign(_textAlign))
                [lib].Replace("${textvalign}", encodeVAlign(_textVAlign))
                [lib].Replace("${textstyle}", _textStyle)
                [lib].Replace("${textcolor}", encodeColor(_textColor))
                [lib].Replace("${text}", encodeJs(Me._text))
                [lib].Replace("${revolve}", encodeBool(Revolve))
                [lib].Replace("${maxprogress}", MaxProgress.ToString)
                [lib].Replace("${hor}", encodeLayout(Layout))
                [lib].Replace("${l2r}", encodeDirection(Direction))
                ' Both direction placeholders are filled from the same encodeDirection result.
                [lib].Replace("${b2t}", encodeDirection(Direction))
                ' The page's buffered markup goes out first: Mono sends unbuffered writes ahead of it.
                HttpContext.Current.Response.Flush()
                ' With buffering now off, the create markup and lib script are sent straight after
                ' the flushed page content.
                HttpContext.Current.Response.Buffer = False
                writer.Write(create.ToString)
                writeScript(writer, [lib].ToString)
                writer.Flush()
                ' Setting hasCreated makes later Render calls write nothing and turns on the
                ' action methods.
                hasCreated = True
            End If
        End Sub

        ''' <summary>
        ''' Overrides Progressor.Reset
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Reset()
            ' Like the other action methods, Reset waits for hasCreated.
            If Not hasCreated Then
                Exit Sub
            End If
            '
            'Set progress to minimum
            '
            m_progress = 0
            '
            'Generate script
            '
            Dim script As New StringBuilder(script_wp_reset)
            script.Replace("${id}", Me.ClientID)
            Try
                '
                'Write script to client
                '
                HttpContext.Current.Response.Buffer = False
                Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                writeScript(writer, script.ToString)
                writer.Flush()
            Catch
                'Supress errors
            End Try
        End Sub

        ''' <summary>
        ''' Overrides Progressor.Start
        ''' </summary>
        ''' <param name="interval">Time interval between 1 increment</param>
        ''' <param name="increment">Number of increments in each step</param>
        ''' <remarks></remarks>
        Public Overrides Sub Start(ByVal interval As Integer, ByVal increment As Integer)
            ' Start leaves m_progress unchanged and passes interval and increment into the script
            ' as text, without range checks.
            If Not hasCreated Then
                Exit Sub
            End If
            '
            'Generate script
            '
            Dim script As New StringBuilder(script_wp_start)
            script.Replace("${id}", Me.ClientID)
            script.Replace("${interval}", interval.ToString)
            script.Replace("${increment}", increment.ToString)
            Try
                '
                'Write script to client
                '
                HttpContext.Current.Response.Buffer = False
                Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                writeScript(writer, script.ToString)
                writer.Flush()
            Catch
                'Supress errors
            End Try
        End Sub
#End Region

#Region "Properties Accessors"
        ''' <summary>Progressor foreground color</summary>
        <Category("Appearance") _
            , Bindable(True) _
            , DefaultValue(GetType(Color), "") _
            , TypeConverter(GetType(WebColorConverter)) _
            , Description("Progressor foreground color.")> _
        Public Overridable Property FgColor() As Color
            Get
                ' Used for the ${fgcolor} placeholder in both the create and designer scripts.
                Return Me._fgColor
            End Get
            Set(ByVal Value As Color)
                Me._fgColor = Value
            End Set
        End Property

        ''' <summary>The message to be shown</summary>
        <Bindable(True) _
            , DefaultValue(TextProgressor.DEFAULT_TEXT) _
            , Description("Text to be shown within the progressor.") _
            , Category("Appearance")> _
        Public Overridable Property Text() As String
            Get
                ' "#wp_percent#" and "#wp_progress#" in this text are replaced only by the
                ' designer branch of Render; the live lib script receives the text through
                ' encodeJs.
                Return Me._text
            End Get
            Set(ByVal Value As String)
                Me._text = Value
            End Set
        End Property

        ''' <summary>Horizontal alignment of text</summary>
        <Bindable(True) _
            , Category("Appearance") _
            , DefaultValue(1) _
            , Description("Horizontal text alignment.")> _
        Public Overridable Property TextAlign() As Align
            Get
                Return Me._textAlign
            End Get
            Set(ByVal Value As Align)
                Me._textAlign = Value
            End Set
        End Property

        ''' <summary>Text color</summary>
        <Category("Appearance") _
            , Bindable(True) _
            , DefaultValue(GetType(Color), "") _
            , TypeConverter(GetType(WebColorConverter)) _
            , Description("Text color.")> _
        Public Overridable Property TextColor() As Color
            Get
                ' Used for ${textcolor} in the lib and designer scripts.
                Return Me._textColor
            End Get
            Set(ByVal Value As Color)
                Me._textColor = Value
            End Set
        End Property

        ''' <summary>Text style</summary>
        <Category("Appearance") _
            , Bindable(True) _
            , DefaultValue(TextProgressor.DEFAULT_TEXT_STYLE) _
            , Description("Inline text style.")> _
        Public Overridable Property TextStyle() As String
            Get
                ' Inserted verbatim into ${textstyle} without encoding.
                Return Me._textStyle
            End Get
            Set(ByVal Value As String)
                Me._textStyle = Value
            End Set
        End Property

        ''' <summary>Vertical alignment of text</summary>
        <Bindable(True) _
            , Category("Appearance") _
            , DefaultValue(1) _
            , Description("Vertical text alignment.")> _
        Public Overridable Property TextVAlign() As VAlign
            Get
                Return Me._textVAlign
            End Get
            Set(ByVal Value As VAlign)
                Me._textVAlign = Value
            End Set
        End Property
#End Region

    End Class

End Namespace

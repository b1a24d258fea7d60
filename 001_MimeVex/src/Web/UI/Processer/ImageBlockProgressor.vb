' Renders a progress bar made of repeated image blocks and drives it from the server by writing
' script straight into the running response. The constructor loads every script template from an
' embedded resource set. Render then lays out the blocks and, on the first non-designer pass,
' writes the create markup and the library script and sets hasCreated. AdvanceTo, End, Reset and
' Start do nothing until hasCreated is set. After that, each one fills a template's "${...}"
' placeholders and flushes it with response buffering off. In the designer, Render writes a
' static, partly filled preview instead.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Resources
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Namespace Web.UI.Processer

    ''' <summary>
    ''' Progressor with a sequence of image blocks inside.
    ''' </summary>
    <DefaultProperty("ImageUrl"), _
    ToolboxData("<{0}:ImageBlockProgressor runat=server></{0}:ImageBlockProgressor>"), _
    ToolboxBitmap(GetType(WebControl), "Ico.ImageBlockProgressor.bmp"), _
    Description("Progressor with a sequence of image blocks inside.")> _
    Public Class ImageBlockProgressor
        Inherits Progressor

        ''' <summary>
        ''' An image size of 0 gives a block of size 0 on that axis; Render then makes no blocks
        ''' along a layout that uses that axis.
        ''' </summary>
        Private Const DEFAULT_IMAGE_HEIGHT As Integer = 0
        Private Const DEFAULT_IMAGE_URL As String = ""
        Private Const DEFAULT_IMAGE_WIDTH As Integer = 0
        ''' <summary>
        ''' Keys into the ImageBlockProgressor resource set; each one names the script template of
        ''' the same-named field below.
        ''' </summary>
        Private Const KEY_WP_ADVANCE As String = "wp_advance"
        Private Const KEY_WP_BLOCK As String = "wp_block"
        Private Const KEY_WP_BLOCK_DESIGNER As String = "wp_block_designer"
        Private Const KEY_WP_BLOCK_NS4 As String = "wp_block_ns4"
        Private Const KEY_WP_CREATE As String = "wp_create"
        Private Const KEY_WP_CREATE_DESIGNER As String = "wp_create_designer"
        Private Const KEY_WP_CREATE_NS4 As String = "wp_create_ns4"
        Private Const KEY_WP_END As String = "wp_end"
        Private Const KEY_WP_LIB As String = "wp_lib"
        Private Const KEY_WP_LIB_NS4 As String = "wp_lib_ns4"
        Private Const KEY_WP_RESET As String = "wp_reset"
        Private Const KEY_WP_START As String = "wp_start"
        Private Const RESOURCE_NAME As String = "ImageBlockProgressor"
        Private _imageHeight As Integer
        Private _imageUrl As String
        Private _imageWidth As Integer
        ''' <summary>
        ''' These fields are protected, so a subclass can replace a template after the base
        ''' constructor has filled it from the resources.
        ''' </summary>
        Protected script_wp_advance As String
        Protected script_wp_block As String
        Protected script_wp_block_designer As String
        Protected script_wp_block_ns4 As String
        Protected script_wp_create As String
        Protected script_wp_create_designer As String
        Protected script_wp_create_ns4 As String
        Protected script_wp_end As String
        Protected script_wp_lib As String
        Protected script_wp_lib_ns4 As String
        Protected script_wp_reset As String
        Protected script_wp_start As String

        Public Sub New()
            _imageUrl = DEFAULT_IMAGE_URL
            _imageWidth = DEFAULT_IMAGE_WIDTH
            _imageHeight = DEFAULT_IMAGE_HEIGHT
            loadScript()
        End Sub

        Public Overrides Sub AdvanceTo(ByVal progress As Integer)
            If hasCreated Then
                ' Example with MaxProgress 100: 250 becomes 50 when Revolve is on and 100 when it
                ' is off. A value of exactly 100 or below, negatives included, is kept as given.
                If progress > MaxProgress Then
                    If Revolve Then
                        m_progress = progress Mod MaxProgress
                    Else
                        m_progress = MaxProgress
                    End If
                Else
                    m_progress = progress
                End If
                Dim builderAdvance As StringBuilder = New StringBuilder(script_wp_advance)
                builderAdvance.Replace("${id}", ClientID)
                ' The placeholder is filled from the Progress member, not from the raw argument.
                builderAdvance.Replace("${progress}", Me.progress.ToString)
                ' Any failure while writing, such as having no current HttpContext, is swallowed;
                ' m_progress has already been updated by then.
                Try
                    ' Buffering is turned off so that this snippet reaches the browser while the
                    ' request is still working.
                    HttpContext.Current.Response.Buffer = False
                    Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                    writeScript(writer, builderAdvance.ToString)
                    writer.Flush()
                Catch
                End Try
            End If
        End Sub

        Public Overrides Sub [End](ByVal hide As Boolean)
            If hasCreated Then
                ' Both End overloads set progress to the maximum before telling the client. This
                ' one never forwards and uses the hide flag.
                m_progress = MaxProgress
                Dim builderEnd As StringBuilder = New StringBuilder(script_wp_end)
                builderEnd.Replace("${id}", ClientID)
                builderEnd.Replace("${forward}", encodeBool(False))
                builderEnd.Replace("${forwardurl}", "")
                builderEnd.Replace("${hide}", encodeBool(hide))
                Try
                    HttpContext.Current.Response.Buffer = False
                    Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                    writeScript(writer, builderEnd.ToString)
                    writer.Flush()
                Catch
                End Try
            End If
        End Sub

        Public Overrides Sub [End](ByVal forwardURL As String)
            If hasCreated Then
                m_progress = MaxProgress
                Dim builderEnd As StringBuilder = New StringBuilder(script_wp_end)
                builderEnd.Replace("${id}", ClientID)
                ' This overload always forwards and never hides; a Nothing URL is sent as an empty
                ' string.
                builderEnd.Replace("${forward}", encodeBool(True))
                builderEnd.Replace("${forwardurl}", If(forwardURL Is Nothing, "", forwardURL))
                builderEnd.Replace("${hide}", encodeBool(False))
                Try
                    HttpContext.Current.Response.Buffer = False
                    Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                    writeScript(writer, builderEnd.ToString)
                    writer.Flush()
                Catch
                End Try
            End If
        End Sub


        Private Sub loadScript()
            Try
                ' The resource base name uses this class's namespace, so a subclass in another
                ' namespace uses the same resource set, in this assembly.
                Dim objResourceManager As ResourceManager = New ResourceManager(GetType(ImageBlockProgressor).Namespace + "." + ImageBlockProgressor.RESOURCE_NAME, System.Reflection.Assembly.GetExecutingAssembly())
                ' ResourceManager.GetString returns Nothing for a missing key, so that template
                ' stays Nothing. A missing resource set instead throws, and the exception is
                ' caught below.
                script_wp_create_designer = objResourceManager.GetString(KEY_WP_CREATE_DESIGNER)
                script_wp_block_designer = objResourceManager.GetString(KEY_WP_BLOCK_DESIGNER)
                script_wp_create = objResourceManager.GetString(KEY_WP_CREATE)
                script_wp_create_ns4 = objResourceManager.GetString(KEY_WP_CREATE_NS4)
                script_wp_block = objResourceManager.GetString(KEY_WP_BLOCK)
                script_wp_block_ns4 = objResourceManager.GetString(KEY_WP_BLOCK_NS4)
                script_wp_lib = objResourceManager.GetString(KEY_WP_LIB)
                script_wp_lib_ns4 = objResourceManager.GetString(KEY_WP_LIB_NS4)
                script_wp_advance = objResourceManager.GetString(KEY_WP_ADVANCE)
                script_wp_start = objResourceManager.GetString(KEY_WP_START)
                script_wp_reset = objResourceManager.GetString(KEY_WP_RESET)
                script_wp_end = objResourceManager.GetString(KEY_WP_END)
            Catch exception As Exception
                ' The message is kept instead of thrown, so that construction succeeds and Render
                ' shows the error text in place of the bar.
                initError += exception.Message
            End Try
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' A load error replaces all output, so none of the layout below runs.
            If initError.Length > 0 Then
                writer.Write(initError)
                writer.Flush()
                Return
            End If
            ' The border takes space on both sides. Example: Width 200 with BorderWidth 1 gives an
            ' innerWidth of 198.
            Dim innerWidth As Integer = Width - 2 * BorderWidth
            Dim innerHeight As Integer = Height - 2 * BorderWidth
            ' A block is clamped to the inner area, so one block never overflows the bar.
            Dim blockWidth As Integer = If(_imageWidth < 0 OrElse _imageWidth > innerWidth, innerWidth, _imageWidth)
            Dim blockHeight As Integer = If(_imageHeight < 0 OrElse _imageHeight > innerHeight, innerHeight, _imageHeight)
            Dim blockCount As Integer
            Dim blockLeft As Integer
            Dim blockTop As Integer
            If Layout = Layout.Horizontal Then
                ' Only whole blocks are placed. Example: an innerWidth of 198 with 20-pixel blocks
                ' gives 9 blocks, and 18 pixels are left unused. A width of 0 gives 0 blocks and
                ' avoids a division by zero.
                blockCount = If(blockWidth = 0, 0, innerWidth \ blockWidth)
                ' Blocks are centred across the bar. Example: an innerHeight of 18 with 10-pixel
                ' blocks gives a top of 4.
                blockTop = (innerHeight - blockHeight) \ 2
                ' LeftToRight and TopDown both count as the forward direction, whichever layout is
                ' used.
                If Direction = Direction.LeftToRight OrElse Direction = Direction.TopDown Then
                    blockLeft = 0
                Else
                    ' In the reverse direction the first block sits at the far end. Example: with
                    ' 198 and 20 it starts at 178 and steps back by 20.
                    blockLeft = innerWidth - blockWidth
                End If
            Else
                blockCount = If(blockHeight = 0, 0, innerHeight \ blockHeight)
                blockLeft = (innerWidth - blockWidth) \ 2
                If Direction = Direction.LeftToRight OrElse Direction = Direction.TopDown Then
                    blockTop = 0
                Else
                    blockTop = innerHeight - blockHeight
                End If
            End If
            If Not isInDesigner Then
                ' Old clients get writeAltImageScript instead of the block markup, and nothing
                ' else is written.
                If isAncient Then
                    writeAltImageScript(writer)
                    Return
                End If
                ' Creation happens once per instance; later Render calls on the same instance
                ' write nothing.
                If Not hasCreated Then
                    Dim builderBlock As StringBuilder
                    Dim builderBlocks As StringBuilder = New StringBuilder
                    Dim builderCreate As StringBuilder
                    Dim builderLib As StringBuilder
                    ' Netscape 4 clients use their own block, create and library templates.
                    If isNS4 Then
                        builderBlock = New StringBuilder(script_wp_block_ns4)
                        builderCreate = New StringBuilder(script_wp_create_ns4)
                        builderLib = New StringBuilder(script_wp_lib_ns4)
                    Else
                        builderBlock = New StringBuilder(script_wp_block)
                        builderCreate = New StringBuilder(script_wp_create)
                        builderLib = New StringBuilder(script_wp_lib)
                    End If

                    ' The first block keeps the starting position, and each later block moves one
                    ' block size along the layout.
                    For i As Integer = 0 To blockCount - 1
                        If i > 0 Then
                            If Layout = Layout.Horizontal Then
                                If Direction = Direction.LeftToRight OrElse Direction = Direction.TopDown Then
                                    blockLeft += blockWidth
                                Else
                                    blockLeft -= blockWidth
                                End If
                            Else
                                If Direction = Direction.LeftToRight OrElse Direction = Direction.TopDown Then
                                    blockTop += blockHeight
                                Else
                                    blockTop -= blockHeight
                                End If
                            End If
                        End If
                        ' A fresh copy is made for each block because Replace changes the builder
                        ' in place, and the shared template has to keep its placeholders.
                        Dim builderTempBlock As StringBuilder = New StringBuilder(builderBlock.ToString)
                        builderTempBlock.Replace("${id}", ClientID)
                        builderTempBlock.Replace("${imgurl}", _imageUrl)
                        builderTempBlock.Replace("${blseq}", i.ToString)
                        builderTempBlock.Replace("${bltop}", blockTop.ToString)
                        builderTempBlock.Replace("${blleft}", blockLeft.ToString)
                        builderTempBlock.Replace("${imgwidth}", blockWidth.ToString)
                        builderTempBlock.Replace("${imgheight}", blockHeight.ToString)
                        builderBlocks.Append(builderTempBlock.ToString)
                    Next

                    builderCreate.Replace("${id}", ClientID)
                    builderCreate.Replace("${width}", Width.ToString)
                    builderCreate.Replace("${height}", Height.ToString)
                    builderCreate.Replace("${borderwidth}", BorderWidth.ToString)
                    builderCreate.Replace("${innerwidth}", innerWidth.ToString)
                    builderCreate.Replace("${innerheight}", innerHeight.ToString)
                    builderCreate.Replace("${bgcolor}", encodeColor(BgColor))
                    builderCreate.Replace("${bordercolor}", encodeColor(BorderColor))
                    ' The block markup built above is placed into the create template here, so the
                    ' loop must finish first.
                    builderCreate.Replace("${blocks}", builderBlocks.ToString)

                    builderLib.Replace("${id}", ClientID)
                    builderLib.Replace("${revolve}", encodeBool(Revolve))
                    builderLib.Replace("${maxprogress}", MaxProgress.ToString)
                    ' The client script receives the real block count, which may be 0.
                    builderLib.Replace("${blks}", blockCount.ToString)

                    ' Buffering is switched off before the bar is written so that it shows while
                    ' the request is still running. hasCreated is set only after the write.
                    ' The page's buffered markup goes out first: Mono sends unbuffered writes ahead of it.
                    HttpContext.Current.Response.Flush()
                    HttpContext.Current.Response.Buffer = False
                    writer.Write(builderCreate.ToString)
                    writeScript(writer, builderLib.ToString)
                    writer.Flush()
                    ' Setting this flag here opens AdvanceTo, End, Reset and Start, which are all
                    ' no-ops until now.
                    hasCreated = True
                End If
            Else
                Dim builderBlocks As StringBuilder = New StringBuilder
                Dim builderCreate As StringBuilder = New StringBuilder(script_wp_create_designer)
                Dim builderBlock As StringBuilder
                For i As Integer = 0 To blockCount - 1
                    ' The preview stops at the first block whose cumulative fraction would exceed
                    ' DEFAULT_PERCENT_DESIGNER. With a blockCount of 0 the loop never runs, so no
                    ' division by zero happens.
                    If CSng(i + 1) / CSng(blockCount) > DEFAULT_PERCENT_DESIGNER Then
                        Exit For
                    End If
                    If i > 0 Then
                        If Layout = Layout.Horizontal Then
                            If Direction = Direction.LeftToRight OrElse Direction = Direction.TopDown Then
                                blockLeft += blockWidth
                            Else
                                blockLeft -= blockWidth
                            End If
                        Else
                            If Direction = Direction.LeftToRight OrElse Direction = Direction.TopDown Then
                                blockTop += blockHeight
                            Else
                                blockTop -= blockHeight
                            End If
                        End If
                    End If
                    ' Designer blocks use their own template; no library script is written,
                    ' because the preview is static.
                    builderBlock = New StringBuilder(script_wp_block_designer)
                    builderBlock.Replace("${id}", ClientID)
                    builderBlock.Replace("${imgurl}", _imageUrl)
                    builderBlock.Replace("${blseq}", i.ToString)
                    builderBlock.Replace("${bltop}", blockTop.ToString)
                    builderBlock.Replace("${blleft}", blockLeft.ToString)
                    builderBlock.Replace("${imgwidth}", blockWidth.ToString)
                    builderBlock.Replace("${imgheight}", blockHeight.ToString)
                    builderBlocks.Append(builderBlock.ToString)
                Next
                builderCreate.Replace("${id}", ClientID)
                builderCreate.Replace("${width}", Width.ToString)
                builderCreate.Replace("${height}", Height.ToString)
                builderCreate.Replace("${borderwidth}", BorderWidth.ToString)
                builderCreate.Replace("${innerwidth}", innerWidth.ToString)
                builderCreate.Replace("${innerheight}", innerHeight.ToString)
                builderCreate.Replace("${bgcolor}", encodeColor(BgColor))
                builderCreate.Replace("${bordercolor}", encodeColor(BorderColor))
                builderCreate.Replace("${blocks}", builderBlocks.ToString)
                writer.Write(builderCreate.ToString)
                writer.Flush()
            End If
        End Sub

        Public Overrides Sub Reset()
            If hasCreated Then
                ' The reset snippet sets progress back to 0 on the client, and m_progress is
                ' cleared to match.
                m_progress = 0
                Dim builderReset As StringBuilder = New StringBuilder(script_wp_reset)
                builderReset.Replace("${id}", ClientID)
                Try
                    HttpContext.Current.Response.Buffer = False
                    Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                    writeScript(writer, builderReset.ToString)
                    writer.Flush()
                Catch
                End Try
            End If
        End Sub

        Public Overrides Sub Start(ByVal interval As Integer, ByVal increment As Integer)
            If hasCreated Then
                Dim builderStart As StringBuilder = New StringBuilder(script_wp_start)
                builderStart.Replace("${id}", ClientID)
                ' Interval and increment are written into the start script as given, without any
                ' range check here.
                builderStart.Replace("${interval}", interval.ToString)
                builderStart.Replace("${increment}", increment.ToString)
                Try
                    HttpContext.Current.Response.Buffer = False
                    Dim writer As HtmlTextWriter = New HtmlTextWriter(HttpContext.Current.Response.Output)
                    writeScript(writer, builderStart.ToString)
                    writer.Flush()
                Catch
                End Try
            End If
        End Sub


        <Category("Appearance"), DefaultValue(DEFAULT_IMAGE_HEIGHT), Bindable(True), _
        Description("Image height."), _
        TypeConverter(GetType(PixelConverter))> _
        Public Overridable Property ImageHeight As Integer
            Get
                Return _imageHeight
            End Get

            Set(ByVal value As Integer)
                ' A negative height is rejected, so an image size can only be 0 or more.
                If value < 0 Then Throw New ArgumentOutOfRangeException()
                _imageHeight = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(DEFAULT_IMAGE_URL), Bindable(True), _
        Description("Image url."), _
        Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Overridable Property ImageUrl As String
            Get
                Return _imageUrl
            End Get

            Set(ByVal value As String)
                ' The URL is written unchanged into every block's ${imgurl} placeholder.
                _imageUrl = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(DEFAULT_IMAGE_WIDTH), Bindable(True), _
        Description("Image width."), _
        TypeConverter(GetType(PixelConverter))> _
        Public Overridable Property ImageWidth As Integer
            Get
                Return _imageWidth
            End Get

            Set(ByVal value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException()
                _imageWidth = value
            End Set
        End Property
    End Class

End Namespace

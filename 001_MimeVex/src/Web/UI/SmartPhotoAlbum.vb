' Shows a photo slideshow by rendering an iframe that points back to the current page, then
' answers the later requests that the iframe content makes to that same page. Every request key is
' prefixed with the control's ClientID through UniqueMark. basePath builds the escaped page URL
' ending in that prefix, so appended names such as Iframe=true form the keys OnLoad checks. OnLoad
' serves embedded resources with the page path substituted, photo bytes or files looked up by ID
' in DataSource, and slideshow XML built by RenderXML and slideNode or read from XmlPath, ending
' the response each time. SliderDesigner supplies design-time HTML for a RichSlider by rendering
' it to a string.
Imports System
Imports System.Web
Imports System.Text
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Xml
Imports System.Web.UI.Design
Imports System.IO


Namespace Web.UI
<ToolboxData("<{0}:SmartPhotoAlbum runat=server></{0}:SmartPhotoAlbum>"), ToolboxBitmap(GetType(SmartPhotoAlbum), "Ico.SmartPhotoAlbum.bmp"), ParseChildren(False), PersistChildren(False), Designer(GetType(MimeVex.Web.UI.SmartPhotoAlbumDesigner))> _
Public Class SmartPhotoAlbum
    Inherits System.Web.UI.WebControls.Panel

    Private _AutoStart As Boolean = True
    Private _DataSource As DataTable
    ''' <summary>
    ''' Used only when DataSource is Nothing; Server.MapPath resolves this relative path against the
    ''' requesting page's folder.
    ''' </summary>
    Private _XmlPath As String = "data.xml"
    ''' <summary>
    ''' True means the thumb and content columns hold image bytes; false means they hold file paths
    ''' passed to WriteFile.
    ''' </summary>
    Private _IsImage As Boolean = True
    ''' <summary>
    ''' Every branch that handles a request ends the response, and Response.End stops the request.
    ''' Within the Iframe branch the first matching key therefore wins, and the final ViewPhoto page
    ''' is written only when no key matches. Requests without these keys reach MyBase.OnLoad.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Dim executingAssembly As Assembly = Assembly.GetExecutingAssembly()
        Dim str As String = ""
        ' The Logo and ShowPhoto requests are handled without the Iframe flag, so they work on any
        ' URL of the page that carries the prefixed key.
        If Me.Context.Request(Me.UniqueMark + "Logo") IsNot Nothing Then
            Dim stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum." & "splash.gif")
            Dim btm As New Bitmap(stream)
            Me.Context.Response.Clear()
            btm.Save(Me.Context.Response.OutputStream, ImageFormat.Gif)
            btm.Dispose()
            Me.Context.Response.End()
            Return
        ElseIf Me.Context.Request(Me.UniqueMark + "ShowPhoto") IsNot Nothing AndAlso Me.Context.Request(Me.UniqueMark + "PhotoID") IsNot Nothing Then
            'Extract the parameters
            Dim photoID As Integer = Integer.Parse(Me.Context.Request(Me.UniqueMark + "PhotoID"))

            'Get the photo from the data source
            Dim found As DataRow() = Me.DataSource.Select("ID=" + photoID.ToString())
            ' An ID with no matching row gets a 404 with an empty body instead of the page.
            If found.Length = 0 Then
                Me.Context.Response.Clear()
                Me.Context.Response.StatusCode = 404
                Me.Context.Response.End()
                Return
            End If
            ' Only the first matching row is served when several rows share the ID.
            Dim dr As DataRow = found(0)

            'write the photo out to the browser with proper header information
            Me.Context.Response.ContentType = dr("type").ToString()
            Me.Context.Response.Clear()
            ' The thumb flag is read without the prefix, matching the &thumb=true that slideNode
            ' appends to thumbnail URLs.
            If Me.Context.Request("thumb") IsNot Nothing Then
                If Me.IsImage Then
                    Me.Context.Response.BinaryWrite(DirectCast(dr("thumb"), Byte()))
                Else
                    Me.Context.Response.WriteFile(dr("thumb").ToString())
                End If
            ElseIf Me.IsImage Then
                Me.Context.Response.BinaryWrite(DirectCast(dr("content"), Byte()))
            Else
                Me.Context.Response.WriteFile(dr("content").ToString())
            End If
            Me.Context.Response.End()
        End If
        ' For a page album.aspx with ClientID Album1, Render's iframe source ends in
        ' ?Album1Iframe=true, which sets this key; during that request basePath ends in
        ' ?Album1Iframe=true&Album1, so a URL formed by appending config to it carries both keys.
        If Me.Context.Request(Me.UniqueMark + "Iframe") IsNot Nothing Then
            If Me.Context.Request(Me.UniqueMark + "uiconfig") IsNot Nothing Then
                Dim stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum." & "uiconfig.xml")
                stream.Position = 0
                Dim sr As New StreamReader(stream)
                ' The page path is placed in XML text here, so ampersands are escaped to &amp;
                ' first; the script and HTML responses below substitute it unescaped.
                str = Me.basePath.Replace("&", "&amp;")
                str = sr.ReadToEnd().Replace("[ThisPagePath]", str)
                Me.Context.Response.ContentType = "text/xml"
                Me.Context.Response.Clear()
                Me.Context.Response.Write(str)
                Me.Context.Response.End()
            End If
            If Me.Context.Request(Me.UniqueMark + "spaces") IsNot Nothing Then
                Dim stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum.paths.css." & "spaces.gif")
                stream.Position = 0
                Dim sr As New StreamReader(stream)
                str = Me.basePath.Replace("&", "&amp;")
                str = sr.ReadToEnd().Replace("[ThisPagePath]", str)
                Me.Context.Response.Clear()
                Me.Context.Response.Write(str)
                Me.Context.Response.End()
            End If
            If Me.Context.Request(Me.UniqueMark + "config") IsNot Nothing Then
                Dim stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum." & "config.xml")
                stream.Position = 0
                Dim sr As New StreamReader(stream)
                str = Me.basePath.Replace("&", "&amp;")
                str = sr.ReadToEnd().Replace("[ThisPagePath]", str)
                Me.Context.Response.ContentType = "text/xml"
                Me.Context.Response.Clear()
                Me.Context.Response.Write(str)
                Me.Context.Response.End()
            End If
            If Me.Context.Request(Me.UniqueMark + "data") IsNot Nothing Then
                If Me.DataSource Is Nothing Then
                    Me.Context.Response.Clear()
                    Me.Context.Response.ContentType = "text/xml"
                    ' Without a DataSource, the file at XmlPath is sent unchanged as the slideshow
                    ' data.
                    Me.Context.Response.WriteFile(Me.Context.Server.MapPath(Me.XmlPath))
                    Me.Context.Response.End()
                Else
                    Me.RenderXML()
                End If
            End If
            If (Me.Context.Request(Me.UniqueMark + "Mega") IsNot Nothing) Then
                Dim stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum.paths.images." & "Mega.gif")
                ' The embedded GIF is decoded into a Bitmap and encoded again as GIF directly into
                ' the response stream.
                Dim btm As New Bitmap(stream)
                Me.Context.Response.Clear()
                btm.Save(Me.Context.Response.OutputStream, ImageFormat.Gif)
                btm.Dispose()
                Me.Context.Response.End()
            End If
            If (Me.Context.Request(Me.UniqueMark + "prgemp") IsNot Nothing) Then
                Dim stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum.paths.images." & "prgemp.gif")
                Dim btm As New Bitmap(stream)
                Me.Context.Response.Clear()
                btm.Save(Me.Context.Response.OutputStream, ImageFormat.Gif)
                btm.Dispose()
                Me.Context.Response.End()
            End If
            If (Me.Context.Request(Me.UniqueMark + "prggrn") IsNot Nothing) Then
                Dim stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum.paths.images." & "prggrn.gif")
                Dim btm As New Bitmap(stream)
                Me.Context.Response.Clear()
                btm.Save(Me.Context.Response.OutputStream, ImageFormat.Gif)
                btm.Dispose()
                Me.Context.Response.End()
            End If
            If Me.Context.Request(Me.UniqueMark + "slideshow3") IsNot Nothing Then
                Dim stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum.paths.scripts." & "slideshow3.js")
                stream.Position = 0
                Dim sr As StreamReader = New StreamReader(stream)
                str = sr.ReadToEnd().Replace("[ThisPagePath]", Me.basePath)
                Me.Context.Response.Clear()
                Me.Context.Response.Write(str)
                Me.Context.Response.End()
            End If
            If Me.Context.Request(Me.UniqueMark + "startup") IsNot Nothing Then
                Dim stream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum.Script." & "Startup.js")
                stream.Position = 0
                Dim sr As StreamReader = New StreamReader(stream)
                str = sr.ReadToEnd().Replace("[ThisPagePath]", Me.basePath)
                Me.Context.Response.Clear()
                Me.Context.Response.Write(str)
                Me.Context.Response.End()
            End If
            ' Any Iframe request that matched none of the keys above gets the viewer page, with
            ' each [ThisPagePath] replaced by the unescaped base path.
            Dim s As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MimeVex.Web.UI.Resource.SmartPhotoAlbum." & "ViewPhoto.htm")
            s.Position = 0
            Dim sreader As StreamReader = New StreamReader(s)
            Dim postString As String = sreader.ReadToEnd()
            str = postString.Replace("[ThisPagePath]", Me.basePath)
            Me.Context.Response.Clear()
            Me.Context.Response.Write(str)
            Me.Context.Response.End()
            Return
        End If
        MyBase.OnLoad(e)
    End Sub
    ''' <summary>
    ''' The iframe fills its container and loads this same page with the Iframe key; the panel's own
    ''' markup is rendered after it.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Width, "100%")
        writer.AddAttribute(HtmlTextWriterAttribute.Height, "100%")
        writer.AddAttribute(HtmlTextWriterAttribute.Src, Me.basePath + "Iframe=true")
        writer.RenderBeginTag(HtmlTextWriterTag.Iframe)
        writer.RenderEndTag()
        MyBase.Render(writer)
    End Sub
    Private Sub RenderXML()
        ' OuterXml of a document without a declaration node leaves the declaration out, so it is
        ' written as text before the document.
        Dim xmlstr As String = "<?xml version=""1.0"" encoding=""utf-8"" ?>" & vbLf
        Dim doc As New XmlDocument()
        'first data
        Dim data As XmlNode = doc.CreateNode(XmlNodeType.Element, "data", Nothing)
        Dim localMode As XmlAttribute = doc.CreateAttribute("localMode")
        localMode.Value = "False"
        data.Attributes.Append(localMode)


        'player
        Dim player As XmlNode = doc.CreateNode(XmlNodeType.Element, "player", Nothing)
        Dim play As XmlAttribute = doc.CreateAttribute("play")
        ' Boolean.ToString gives True or False, in the same form as the fixed False values beside
        ' it.
        play.Value = Me.AutoStart.ToString()
        Dim startIndex As XmlAttribute = doc.CreateAttribute("startIndex")
        startIndex.Value = "0"
        Dim [loop] As XmlAttribute = doc.CreateAttribute("loop")
        [loop].Value = "False"
        player.Attributes.Append(play)
        player.Attributes.Append(startIndex)
        player.Attributes.Append([loop])



        ' The speed range of 1 to 30 with a default of 5, the full-screen flag and the start index
        ' are fixed; only play and the slides come from the control.
        Dim speed As XmlNode = doc.CreateNode(XmlNodeType.Element, "speed", Nothing)
        Dim min As XmlAttribute = doc.CreateAttribute("min")
        min.Value = "1"
        Dim max As XmlAttribute = doc.CreateAttribute("max")
        max.Value = "30"
        Dim defaultSpeed As XmlAttribute = doc.CreateAttribute("default")
        defaultSpeed.Value = "5"
        speed.Attributes.Append(min)
        speed.Attributes.Append(max)
        speed.Attributes.Append(defaultSpeed)


        Dim size As XmlNode = doc.CreateNode(XmlNodeType.Element, "size", Nothing)
        Dim fullScreen As XmlAttribute = doc.CreateAttribute("fullScreen")
        fullScreen.Value = "True"
        size.Attributes.Append(fullScreen)


        player.AppendChild(speed)
        player.AppendChild(size)
        'slideData
        Dim slideData As XmlNode = doc.CreateNode(XmlNodeType.Element, "slideData", Nothing)
        Dim slides As XmlNode = doc.CreateNode(XmlNodeType.Element, "slides", Nothing)
        Dim table As DataTable = Me.DataSource
        Dim start As XmlAttribute = doc.CreateAttribute("start")
        start.Value = "0"
        Dim [end] As XmlAttribute = doc.CreateAttribute("end")
        ' end is the last zero-based row index: three rows give 2, and an empty table gives -1.
        [end].Value = (table.Rows.Count - 1).ToString()
        slides.Attributes.Append(start)
        slides.Attributes.Append([end])
        ' Slides follow the table's row order.
        For Each dr As DataRow In table.Rows
            slides.AppendChild((Me.slideNode(doc, dr)))
        Next
        slideData.AppendChild(slides)


        'build outmost
        data.AppendChild(player)
        data.AppendChild(slideData)
        doc.AppendChild(data)


        Me.Context.Response.ContentType = "text/xml"
        Me.Context.Response.Charset = "utf-8"
        Me.Context.Response.Clear()
        Me.Context.Response.Write(xmlstr + doc.OuterXml)
        Me.Context.Response.End()
    End Sub
    ''' <summary>
    ''' Builds one slide from a row; the row needs id, length, awidth, aheight, width, height and
    ''' details columns, or the DataRow indexer throws.
    ''' </summary>
    Private Function slideNode(ByVal doc As XmlDocument, ByVal dr As DataRow) As XmlNode
        Dim slide As XmlNode = doc.CreateNode(XmlNodeType.Element, "slide", Nothing)

        'thumb 
        Dim images As XmlNode = doc.CreateNode(XmlNodeType.Element, "images", Nothing)
        Dim thumb As XmlNode = doc.CreateNode(XmlNodeType.Element, "image", Nothing)
        Dim thumbPath As String = Context.Request.Url.AbsoluteUri
        thumbPath = thumbPath.Substring(0, thumbPath.LastIndexOf("/"))
        Dim size As XmlAttribute = doc.CreateAttribute("size")
        size.Value = dr("length").ToString()
        Dim thumbWidth As XmlAttribute = doc.CreateAttribute("width")
        thumbWidth.Value = dr("awidth").ToString()
        Dim thumbHeight As XmlAttribute = doc.CreateAttribute("height")
        thumbHeight.Value = dr("aheight").ToString()
        ' For row id 7 and ClientID Album1, this is the base path followed by
        ' ShowPhoto=true&Album1PhotoID=7&thumb=true; the base path ends in ?Album1 or &Album1, so
        ' the first key is Album1ShowPhoto, as OnLoad expects.
        thumb.InnerText = Me.basePath + "ShowPhoto=true&" + Me.UniqueMark + "PhotoID=" + dr("id").ToString() + "&thumb=true"
        thumb.Attributes.Append(size)
        thumb.Attributes.Append(thumbWidth)
        thumb.Attributes.Append(thumbHeight)

        Dim bigimage As XmlNode = doc.CreateNode(XmlNodeType.Element, "image", Nothing)
        Dim w_attr As XmlAttribute = doc.CreateAttribute("width")
        w_attr.Value = dr("width").ToString()
        Dim h_attr As XmlAttribute = doc.CreateAttribute("height")
        h_attr.Value = dr("height").ToString()
        bigimage.InnerText = Me.basePath + "ShowPhoto=true&" + Me.UniqueMark + "PhotoID=" + dr("id").ToString()
        ' A cloned attribute gives the full image its own size attribute, with the same length
        ' value as the thumbnail.
        bigimage.Attributes.Append(DirectCast(size.Clone(), XmlAttribute))
        bigimage.Attributes.Append(w_attr)
        bigimage.Attributes.Append(h_attr)
        images.AppendChild(thumb)
        images.AppendChild(bigimage)

        'details
        Dim title As XmlNode = doc.CreateNode(XmlNodeType.Element, "title", Nothing)
        Dim details As XmlNode = doc.CreateNode(XmlNodeType.Element, "details", Nothing)
        ' InnerText escapes markup characters in details, so the text is stored as text and not
        ' parsed as XML.
        details.InnerText = dr("details").ToString()

        images.AppendChild(thumb)
        images.AppendChild(bigimage)

        slide.AppendChild(images)
        slide.AppendChild(title)
        slide.AppendChild(details)
        Return slide
    End Function
    <Description("image or url,only for DataSource,no support xml"), Bindable(True), Category("Smart Album")> Public Property IsImage() As Boolean
        Get
            Return Me._IsImage
        End Get
        Set(ByVal value As Boolean)
            Me._IsImage = value
        End Set
    End Property
    <Description("Auto Start Play"), Bindable(True), Category("Smart Album")> Public Property AutoStart() As Boolean
        Get
            Return Me._AutoStart
        End Get
        Set(ByVal value As Boolean)
            Me._AutoStart = value
        End Set
    End Property


    Private ReadOnly Property basePath() As String
        Get
            ' A page URI ending in album.aspx gives album.aspx?Album1 for ClientID Album1, and one
            ' ending in ?id=3 gives ?id=3&Album1.
            Dim str As String = EscapeUrlText(Me.Context.Request.Url.AbsoluteUri)
            Return str + (If(str.IndexOf("?") >= 0, "&", "?")) + Me.UniqueMark
        End Get
    End Property

    Private Shared Function EscapeUrlText(ByVal url As String) As String
        Dim sb As New StringBuilder(url.Length)
        For Each ch As Char In url
            ' Letters, digits and the URI unreserved and reserved marks pass through, and % is
            ' kept so existing escapes are not doubled; any other character is escaped, so a space
            ' becomes %20, an apostrophe %27, and é its two UTF-8 bytes %C3%A9.
            If (ch >= "a"c AndAlso ch <= "z"c) OrElse (ch >= "A"c AndAlso ch <= "Z"c) OrElse (ch >= "0"c AndAlso ch <= "9"c) OrElse "-._~:/?#[]@!$&()*+,;=%".IndexOf(ch) >= 0 Then
                sb.Append(ch)
            Else
                For Each b As Byte In Encoding.UTF8.GetBytes(ch.ToString())
                    sb.Append("%").Append(b.ToString("X2"))
                Next
            End If
        Next
        Return sb.ToString()
    End Function
    <Bindable(True), Description("DataTable or DataSet"), Category("Smart Album")> Public Property DataSource() As DataTable
        Get
            Return Me._DataSource
        End Get
        Set(ByVal Value As DataTable)
            Me._DataSource = Value
        End Set
    End Property
    <Browsable(False), [ReadOnly](True), Bindable(False), Category("Smart Album")> Public ReadOnly Property PageName() As String
        Get
            Dim absPath As String = Me.Context.Request.Url.AbsolutePath
            ' Returns the text after the last slash of the path, so /photos/album.aspx gives
            ' album.aspx, and a path ending in a slash gives an empty string.
            Return absPath.Substring(absPath.LastIndexOf("/") + 1, absPath.Length - absPath.LastIndexOf("/") - 1)
        End Get
    End Property

    Private ReadOnly Property preMark() As String
        Get
            Dim tempMark As String = MyBase.NamingContainer.ClientID
            tempMark = If(tempMark Is Nothing, "", tempMark)
            Return tempMark + (If(tempMark = "", "", "_"))
        End Get
    End Property
    ''' <summary>
    ''' ClientID prefixes every request key OnLoad reads, so two albums on one page answer separate
    ''' requests.
    ''' </summary>
    Public ReadOnly Property UniqueMark() As String
        Get
            Return MyBase.ClientID
        End Get
    End Property
    ''' <summary>
    ''' The setter discards assignments, so Visible stays True and the iframe is rendered even if
    ''' markup or code sets it to False.
    ''' </summary>
    Public Overrides Property Visible() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <Description("Xml File Path"), Category("Smart Album"), Bindable(True)> Public Property XmlPath() As String
        Get
            Return Me._XmlPath
        End Get
        Set(ByVal value As String)
            Me._XmlPath = value
        End Set
    End Property


End Class

''' <summary>
''' Produces design-time HTML by rendering a RichSlider instance through its normal RenderControl
''' path.
''' </summary>
Friend Class SliderDesigner
    Inherits ControlDesigner

    Public Overrides Function GetDesignTimeHtml() As String
        Try
            Dim designerSlider As RichSlider = CType(Component, RichSlider)
            Dim sb As StringBuilder = New StringBuilder()
            Dim sw As StringWriter = New StringWriter(sb)
            Dim tw As HtmlTextWriter = New HtmlTextWriter(sw)
            designerSlider.RenderControl(tw)

            ' Flushing pushes buffered writer output into the StringBuilder before its text is
            ' read.
            tw.Flush()
            sw.Flush()

            ' Return the design-time HTML
            Return sb.ToString()
        Catch ex As Exception
            ' Any failure, including a component that is not a RichSlider, shows a placeholder
            ' holding the exception text instead of failing the designer.
            Return CreatePlaceHolderDesignTimeHtml("Error generating design-time HTML:" _
                                                   & CType(vbLf & vbLf _
                                                           & ex.ToString(), String))
        End Try
    End Function
End Class

End Namespace

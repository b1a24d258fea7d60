Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports System.Web
Imports MimeVex.Barcode.Encoder

Namespace Barcode

    ''' <summary>
    ''' Answers the image requests of EaseWebControl (ImageService.axd): draws the symbol its
    ''' query describes at 96 dpi, applies the rotation and writes the image.
    ''' </summary>
    Public Class ImageService
        Implements IHttpHandler

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                ' Every value used by ProcessRequest is a local, so one instance can serve any
                ' number of requests.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Undoes EaseWebControl's escapes: "~0" and two digits for codes up to 96, "~"
        ''' and three digits for codes 123 to 254. Any other "~" is itself.
        ''' </summary>
        Friend Shared Function Unescape(ByVal text As String) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                ' Only "~" followed by a digit can start an escape. "~" at the end or before a
                ' non-digit is copied as itself.
                If c = "~"c AndAlso i + 1 < text.Length AndAlso Char.IsDigit(text(i + 1)) Then
                    If text(i + 1) = "0"c Then
                        ' Two digits when they give an escaped code, else one.
                        If i + 3 < text.Length AndAlso Char.IsDigit(text(i + 2)) AndAlso Char.IsDigit(text(i + 3)) AndAlso IsEscaped(Integer.Parse(text.Substring(i + 2, 2))) Then
                            sb.Append(ChrW(Integer.Parse(text.Substring(i + 2, 2))))
                            i += 4
                            Continue While
                        ElseIf i + 2 < text.Length AndAlso Char.IsDigit(text(i + 2)) Then
                            ' The single digit after "~0" is the char code itself: "~05" gives
                            ' char 5. In "~065" this yields char 6, and the "5" is then copied on
                            ' its own.
                            sb.Append(ChrW(AscW(text(i + 2)) - &H30))
                            i += 3
                            Continue While
                        End If
                    ElseIf i + 3 < text.Length AndAlso Char.IsDigit(text(i + 2)) AndAlso Char.IsDigit(text(i + 3)) Then
                        ' The three digits start right after "~". "~123" gives "{". "~100" is
                        ' below 123, so the "~" is copied and "100" follows as plain text.
                        Dim code As Integer = Integer.Parse(text.Substring(i + 1, 3))
                        If code >= 123 AndAlso code < 255 Then
                            sb.Append(ChrW(code))
                            i += 4
                            Continue While
                        End If
                    End If
                End If
                sb.Append(c)
                i += 1
            End While
            Return sb.ToString()
        End Function

        Private Shared Function IsEscaped(ByVal code As Integer) As Boolean
            ' The escaped codes are those below "0" and the punctuation from ":" to "@" and from
            ' "[" to "`", that is, the ASCII below 97 that is neither a digit nor a capital
            ' letter.
            Return code < 48 OrElse (code >= 58 AndAlso code <= 64) OrElse (code >= 91 AndAlso code <= 96)
        End Function

        Private Shared Function ParseColor(ByVal name As String, ByVal fallback As Color) As Color
            If String.IsNullOrEmpty(name) Then Return fallback
            Dim argb As Integer
            ' Eight hex digits are read as AARRGGBB, so "FF0000FF" is opaque blue. Hex parsing of
            ' Integer keeps the high alpha bit as a negative number, which FromArgb accepts. Any
            ' other text is treated as a color name.
            If name.Length = 8 AndAlso Integer.TryParse(name, System.Globalization.NumberStyles.HexNumber, Nothing, argb) Then
                Return Color.FromArgb(argb)
            End If
            Return Color.FromName(name)
        End Function

        Private Shared Function Int(ByVal q As Collections.Specialized.NameValueCollection, ByVal key As String, ByVal fallback As Integer) As Integer
            Dim v As Double
            ' Values are parsed as Double and then rounded by CInt, so "12.7" gives 13 and "2.5"
            ' gives 2. A missing or unparsable value gives the fallback.
            If Double.TryParse(q(key), v) Then Return CInt(v)
            Return fallback
        End Function

        Private Shared Function Bool(ByVal q As Collections.Specialized.NameValueCollection, ByVal key As String, ByVal fallback As Boolean) As Boolean
            Dim v As Boolean
            ' Only "True" or "False", in any case, are accepted. "1" or a missing key gives the
            ' fallback.
            If Boolean.TryParse(q(key), v) Then Return v
            Return fallback
        End Function

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim q As Collections.Specialized.NameValueCollection = context.Request.QueryString
            Dim symbology As Symbology = CType(Int(q, "symbology", 0), Symbology)
            Dim text As String = Unescape(If(q("text"), ""))
            ' Both sizes are raised to at least 1, because Bitmap needs positive dimensions.
            Dim width As Integer = Math.Max(1, Int(q, "width", 240))
            Dim height As Integer = Math.Max(1, Int(q, "height", 150))
            Dim fontSize As Single
            ' A missing, unparsable, zero or negative font size becomes 10.
            If Not Single.TryParse(q("fontsize"), fontSize) OrElse fontSize <= 0 Then fontSize = 10
            Dim font As New Font(If(q("fontname"), "Times New Roman"), fontSize)
            Dim fore As Color = ParseColor(q("forecolor"), Color.Black)
            Dim back As Color = ParseColor(q("backcolor"), Color.White)
            Dim comment As String = q("topcomment")
            Dim leftmargin As Integer = Int(q, "leftmargin", 0)
            Dim topmargin As Integer = Int(q, "topmargin", 0)
            Dim commentLeft As Integer = Int(q, "topcommentleftmargin", 0)
            Dim commentTop As Integer = Int(q, "topcommenttopmargin", 0)

            Dim bmp As New Bitmap(width, height)
            ' 96 dpi matches the resolutiondpi given to LinearImage below.
            bmp.SetResolution(96, 96)
            Dim g As Graphics = Graphics.FromImage(bmp)
            ' Each branch fills an encoder from the query, encodes the unescaped text into a
            ' module string, and passes that string with the shared colors, font, comment and
            ' margins to its image class, which draws on g.
            If symbology = Symbology.PDF417 Then
                Dim encoder As New PDF417Encoder()
                Dim ratio As Double
                ' The ratio is only set when it parses, otherwise the encoder's default of 1
                ' stays.
                If Double.TryParse(q("aspectratio"), ratio) Then encoder.aspectRatio = ratio
                ' A missing maxcols or maxrows gives 0, which leaves that dimension to ZXing.
                encoder.codeColumns = Int(q, "maxcols", 0)
                encoder.codeRows = Int(q, "maxrows", 0)
                encoder.modulewidth = Int(q, "modulewidth", 1)
                encoder.moduleheight = Int(q, "moduleheight", 3)
                encoder.errorLevel = Int(q, "securitylevel", 9)
                encoder.isTruncated = Bool(q, "truncated", False)
                Dim img As New PDF417Image()
                img.encodebinarystr = encoder.Encode(text)
                ' The encoder only holds the module sizes, so they are copied onto the image that
                ' applies them.
                img.modulewidth = encoder.modulewidth
                img.moduleheight = encoder.moduleheight
                img.backcolor = back : img.forecolor = fore : img.txtFont = font : img.topcomment = comment
                img.symbolwidth = width : img.symbolheight = height
                img.leftmargin = leftmargin : img.topmargin = topmargin
                img.topcommentleftmargin = commentLeft : img.topcommenttopmargin = commentTop
                img.DrawPDF417(g)
            ElseIf symbology = Symbology.DataMatrix Then
                Dim encoder As New DataMatrixEncoder()
                ' datamatrixsize is a DataMatrixSize ordinal, and a missing value gives 0, the
                ' automatic size.
                encoder.targetSizeID = Int(q, "datamatrixsize", 0)
                encoder.m_nPreferredEncodation = Int(q, "encodationmode", 0)
                encoder.binaryEncode = True
                Dim img As New DataMatrixImage()
                img.encodebinarystr = encoder.Encode(text)
                img.modulewidth = Int(q, "datamatrixmodulesize", 2)
                ' Height follows width, so a DataMatrix module is always square. The default is 2
                ' px.
                img.moduleheight = img.modulewidth
                img.backcolor = back : img.forecolor = fore : img.txtFont = font : img.topcomment = comment
                img.symbolwidth = width : img.symbolheight = height
                img.leftmargin = leftmargin : img.topmargin = topmargin
                img.topcommentleftmargin = commentLeft : img.topcommenttopmargin = commentTop
                img.DrawDataMatrix(g)
            Else
                Dim encoder As New LinearEncoder()
                encoder.narrowratio = Int(q, "ratio", 3)
                ' As EaseWinControl: the check digit is optional only for these four.
                Dim addCheck As Boolean = Bool(q, "addcheckdigit", True)
                ' For every symbology except these four, the addcheckdigit query is overridden to
                ' True.
                If symbology <> Symbology.Code39 AndAlso symbology <> Symbology.Code25 AndAlso symbology <> Symbology.I25 AndAlso symbology <> Symbology.Codabar Then
                    addCheck = True
                End If
                Dim checkstr As String = Nothing, encodeinfo As String = Nothing, encodevalue As String = Nothing
                Dim img As New LinearImage()
                ' When the text cannot be encoded, the module string is "", and DrawLinear then
                ' draws no bars but still draws the comment and text.
                img.encodebinarystr = encoder.Encoding(CInt(symbology), text, addCheck, checkstr, encodeinfo, encodevalue)
                ' The text shown is the unescaped input, not encodevalue, so the Bookland and full
                ' ASCII Code 39 rewrites done by the encoder do not appear under the bars.
                img.encodestr = text
                img.checkstr = checkstr
                img.symbology = CInt(symbology)
                img.resolutiondpi = 96
                ' At least 1 px per module, so no bar collapses to zero width.
                img.narrowbarwidth = Math.Max(1, Int(q, "narrowbarwidth", 1))
                img.barheight = Int(q, "barheight", 96)
                img.textmargin = Int(q, "textmargin", 0)
                img.showtext = Bool(q, "showtext", True)
                img.bearerbars = Bool(q, "bearerbars", False)
                img.texttostretch = Bool(q, "texttostretch", True)
                img.addcheckdigittotext = Bool(q, "addcheckdigittotext", True)
                img.textalignment = Int(q, "textalignment", 1)
                img.backcolor = back : img.forecolor = fore : img.txtFont = font : img.topcomment = comment
                img.symbolwidth = width : img.symbolheight = height
                img.leftmargin = leftmargin : img.topmargin = topmargin
                img.topcommentleftmargin = commentLeft : img.topcommenttopmargin = commentTop
                img.DrawLinear(g)
            End If
            g.Dispose()
            ' Drawing is finished and its Graphics released before the bitmap is rotated by the
            ' rotation value, 0 by default.
            EaseWinControl.RotateImage(bmp, CType(Int(q, "rotation", 0), Rotation))

            Dim format As ImageFormat = ImageFormat.Jpeg
            Dim mime As String = "image/jpeg"
            ' The match is case-sensitive. A missing or unknown format, or a lowercase name, gives
            ' JPEG.
            Select Case q("imageformat")
                Case "Bmp" : format = ImageFormat.Bmp : mime = "image/bmp"
                Case "Gif" : format = ImageFormat.Gif : mime = "image/gif"
                Case "Png" : format = ImageFormat.Png : mime = "image/png"
            End Select
            Dim ms As New MemoryStream()
            ' The image is encoded into memory first, so the content type can be set and the bytes
            ' written in one call.
            bmp.Save(ms, format)
            bmp.Dispose()
            context.Response.ContentType = mime
            context.Response.BinaryWrite(ms.ToArray())
        End Sub
    End Class

End Namespace

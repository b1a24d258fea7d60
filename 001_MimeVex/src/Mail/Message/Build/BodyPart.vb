Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions


Namespace Mail.Message.Build


    ''' <summary>
    ''' Outgoing body part. Every constructor creates an empty custom header collection. Unless
    ''' given, the format is Plain and the encoding QuotedPrintable, and AutoWrap starts at 0.
    ''' </summary>
    Public Class BodyPart


        Private auto_wrap_ As Integer
        Private body_ As String
        Private encoding_ As BodyPartEncoding
        Private format_ As BodyPartFormat
        Private headers_ As CustomHeaderCollection

        Sub New()
            body_ = ""
            format_ = BodyPartFormat.Plain
            encoding_ = BodyPartEncoding.QuotedPrintable
            headers_ = New CustomHeaderCollection
        End Sub

        Sub New(ByVal Body As String)
            body_ = Body
            format_ = BodyPartFormat.Plain
            encoding_ = BodyPartEncoding.QuotedPrintable
            headers_ = New CustomHeaderCollection
        End Sub

        Sub New(ByVal Body As String, ByVal format As BodyPartFormat)
            body_ = Body
            format_ = format
            encoding_ = BodyPartEncoding.QuotedPrintable
            headers_ = New CustomHeaderCollection
        End Sub

        Sub New(ByVal Body As String, ByVal format As BodyPartFormat, ByVal encoding As BodyPartEncoding)
            body_ = Body
            format_ = format
            encoding_ = encoding
            headers_ = New CustomHeaderCollection
        End Sub

        ''' <summary>
        ''' Import the file pointed to by URI and use it as the body for the current file.
        ''' </summary>
        ''' <param name="URI">Location of the web page.</param>
        ''' <param name="Base">Base path of new page. [Example: file://c:/temp/] or [http://www.yourdomain.example/path/]</param>
        ''' <remarks>If the html images are remote then you must make sure to add it as a related attachment if they are remote.
        ''' This function will <B>not</B> import images.</remarks>
        Public Sub ImportFromURI(ByVal URI As String, ByVal Base As String)

            'Add trailing slash to base if missing
            If Base(Base.Length - 1) <> "/"c Then
                Base &= "/"
            End If

            'Create request
            Dim req As WebRequest = System.Net.WebRequest.Create(URI)
            ' Base now ends with "/". An empty Base has already thrown IndexOutOfRangeException in
            ' the check above, and that exception is not wrapped in SMTPImportException.
            req.Method = "GET"
            req.Timeout = 120000 '2 minutes
            Dim response As WebResponse

            'Get Response
            Try
                ' Only a WebException is wrapped here; other request failures reach the caller
                ' unchanged.
                response = req.GetResponse()
            Catch err As WebException
                Throw New MimeVex.Mail.Smtp.SMTPImportException(err.Message, err, ImportErrors.GetResponse)
            End Try

            'Read in html page
            Try
                ' The page is decoded in the charset the server names in its Content-Type, else as UTF-8.
                Dim pageEncoding As System.Text.Encoding = System.Text.Encoding.UTF8
                If TypeOf response Is HttpWebResponse Then
                    Dim charset As Match = Regex.Match(response.ContentType, "charset\s*=\s*""?([^"";\s]+)", RegexOptions.IgnoreCase)
                    If charset.Success Then pageEncoding = System.Text.Encoding.GetEncoding(charset.Groups(1).Value)
                End If
                Dim reader As StreamReader = New StreamReader(response.GetResponseStream, pageEncoding)
                body_ = reader.ReadToEnd()
                reader.Close()
            Catch err As Exception
                Throw New MimeVex.Mail.Smtp.SMTPImportException(err.Message, err, ImportErrors.ReadingStream)
            End Try

            Try
                ' Group 1 is the value of an href or src attribute, quoted or unquoted.
                Dim anchors As New Regex("(href\s*|src)=\s*(?:""(?<1>[^""]*)""|(?<1>\S+))", RegexOptions.IgnoreCase Or RegexOptions.Compiled)

                'Replace all links with fully qualified refs
                Dim matchResult As Match = anchors.Match(body_)
                'Location shift caused by the inserts made so far
                Dim locationshift As Integer = 0
                While matchResult.Success

                    ' Values starting with "http" in any case, including https, and mail links,
                    ' fragments, data URIs and protocol-relative links are left unchanged. This
                    ' Substring is outside the inner Try, so a match within four characters of the
                    ' end raises ParsingHTML.
                    Dim curstring As String = body_.Substring(matchResult.Groups(1).Index + locationshift, 4)
                    Dim link As String = matchResult.Groups(1).ToString().ToLower

                    Try
                        If curstring.ToLower <> "http" AndAlso Not link.StartsWith("mailto:") AndAlso Not link.StartsWith("#") _
                                AndAlso Not link.StartsWith("data:") AndAlso Not link.StartsWith("//") Then
                            ' An empty quoted value throws here and is skipped by the empty Catch.
                            If matchResult.Groups(1).ToString()(0) = "/"c Then 'Absolute path
                                body_ = body_.Insert(matchResult.Groups(1).Index + locationshift, Base.Substring(0, Base.Length - 1))
                                locationshift += Base.Length - 1
                            Else 'Relative path
                                body_ = body_.Insert(matchResult.Groups(1).Index + locationshift, Base)
                                locationshift += Base.Length
                            End If
                        End If
                    Catch 'Catch overflow in shift can occur when changing the body length but the shift variable is not adjustable.
                    End Try

                    'Next Match
                    matchResult = matchResult.NextMatch()

                End While
            Catch err As Exception
                Throw New MimeVex.Mail.Smtp.SMTPImportException(err.Message, err, ImportErrors.ParsingHTML)
            End Try

            'Fix formatting to HTML and quoted-printable encoding
            format_ = BodyPartFormat.HTML
            encoding_ = BodyPartEncoding.QuotedPrintable
        End Sub

        ''' <summary>
        ''' Gets/sets the position for wrapping text.
        ''' </summary>
        Public Property AutoWrap() As Integer
            Get
                Return auto_wrap_
            End Get
            Set(ByVal Value As Integer)
                auto_wrap_ = Value
            End Set
        End Property


        ''' <summary>
        ''' Gets/Sets the body of the email body paart object. 
        ''' </summary>
        Public Property Body() As String
            Get
                Return body_
            End Get
            Set(ByVal Value As String)
                body_ = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the custom header collection for the email body part object.
        ''' </summary>
        Public Property CustomHeaders() As CustomHeaderCollection
            Get
                Return headers_
            End Get
            Set(ByVal Value As CustomHeaderCollection)
                headers_ = Value
            End Set
        End Property

        ''' <summary>
        ''' Sets/gets the encoding of the current body part object.
        ''' </summary>
        Public Property Encoding() As BodyPartEncoding
            Get
                Return encoding_
            End Get
            Set(ByVal Value As BodyPartEncoding)
                encoding_ = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the format of the current body part object.
        ''' </summary>
        Public Property Format() As BodyPartFormat
            Get
                Return format_
            End Get
            Set(ByVal Value As BodyPartFormat)
                format_ = Value
            End Set
        End Property

    End Class


End Namespace

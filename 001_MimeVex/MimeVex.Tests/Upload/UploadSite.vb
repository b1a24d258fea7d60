Imports System.Drawing
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports MimeVex.Common
Imports MimeVex.Web.UI

Namespace Upload

    ''' <summary>
    ''' The test site (Upload/Site/web.config) in a fresh folder, with bin/ and an upload folder
    ''' "files" holding red.png (40x30), and one session.
    ''' </summary>
    Public Class UploadSite
        ''' <summary>
        ''' Root is the fresh site folder, and Files is its "files" sub-folder that the dialog
        ''' button uploads into.
        ''' </summary>
        Public ReadOnly Root As String
        Public ReadOnly Files As String
        Private ReadOnly _host As ControlsPageHost
        ''' <summary>
        ''' Holds the session cookie as "ASP.NET_SessionId=value"; it is sent with every request and
        ''' replaced whenever a response sets a new one, and setting it to Nothing starts a new
        ''' session.
        ''' </summary>
        Public Cookie As String

        Public Sub New()
            Root = ControlsSiteFixture.LayOut("Upload/Site")
            Files = Path.Combine(Root, "files")
            Directory.CreateDirectory(Files)
            ' The page host runs over Root; Unload passes it back to HostedApp.Unload when the
            ' site is no longer needed.
            _host = CType(HostedApp.Create(GetType(ControlsPageHost), Root), ControlsPageHost)
        End Sub

        Public Sub Unload()
            HostedApp.Unload(_host)
        End Sub

        ''' <summary>
        ''' Builds a PNG of the given size in one colour with a 2x2 white square at the centre; for
        ''' 40x30 the square starts at (20,15), because integer division is used.
        ''' </summary>
        Public Shared Function MakeImage(width As Integer, height As Integer, color As Color) As Byte()
            Using bmp As New Bitmap(width, height)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(color)
                    g.FillRectangle(Brushes.White, width \ 2, height \ 2, 2, 2)
                End Using
                Dim ms As New MemoryStream()
                ' The bitmap is saved while it is still open inside its Using block.
                bmp.Save(ms, Imaging.ImageFormat.Png)
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>A GET (body Nothing) or a multipart POST; keeps the session cookie.</summary>
        Public Function Request(page As String, query As String, Optional fields As String() = Nothing, Optional fileField As String = Nothing, Optional fileName As String = Nothing, Optional fileType As String = Nothing, Optional fileData As Byte() = Nothing) As HostResponse
            Dim contentType As String = Nothing
            Dim body As Byte() = Nothing
            ' A body is built only when fields or a file are given; otherwise the body and content
            ' type stay Nothing and the host makes a GET.
            If fields IsNot Nothing OrElse fileField IsNot Nothing Then
                ' A GUID boundary is unlikely to occur inside the field values or the test
                ' payloads.
                Dim boundary As String = "----mv" & Guid.NewGuid().ToString("n")
                contentType = "multipart/form-data; boundary=" & boundary
                Dim ms As New MemoryStream()
                Dim w = Sub(s As String)
                            Dim b As Byte() = Encoding.UTF8.GetBytes(s)
                            ms.Write(b, 0, b.Length)
                        End Sub
                If fields IsNot Nothing Then
                    ' Fields are read as name/value pairs, stepping by two, so the array must have
                    ' an even length.
                    For i As Integer = 0 To fields.Length - 1 Step 2
                        w("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & fields(i) & """" & vbCrLf & vbCrLf & fields(i + 1) & vbCrLf)
                    Next
                End If
                If fileField IsNot Nothing Then
                    ' The file part's headers carry the field name, the client file name and the
                    ' content type, and the raw bytes follow without any encoding.
                    w("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & fileField & """; filename=""" & fileName & """" & vbCrLf & "Content-Type: " & fileType & vbCrLf & vbCrLf)
                    ms.Write(fileData, 0, fileData.Length)
                    ' This CRLF ends the file part before the closing boundary, which is marked
                    ' with a trailing "--".
                    w(vbCrLf)
                End If
                w("--" & boundary & "--" & vbCrLf)
                body = ms.ToArray()
            End If
            ' Passes the body, content type and current cookie to the host on port 80.
            Dim r As HostResponse = _host.Run(page, query, body, contentType, Nothing, Cookie, 80)
            For Each h As String In r.Headers
                If h.StartsWith("Set-Cookie: ASP.NET_SessionId=", StringComparison.OrdinalIgnoreCase) Then
                    ' Substring(12) drops the 12-character "Set-Cookie: " prefix, and the split
                    ' keeps what comes before the first ";", so "ASP.NET_SessionId=abc; path=/"
                    ' gives "ASP.NET_SessionId=abc".
                    Cookie = h.Substring(12).Split(";"c)(0)
                End If
            Next
            Return r
        End Function
    End Class

    ''' <summary>
    ''' A page hosting the dialog button for the text box "Picked"; the query string sets the
    ''' button's properties by name (e.g. AllowDelete=True, MaxBytes=100).
    ''' </summary>
    Public Class ButtonPage
        Inherits Page
        Implements SessionState.IRequiresSessionState

        ''' <summary>
        ''' The controls are built in OnInit so that they exist before posted data and view state
        ''' are applied to them.
        ''' </summary>
        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            Dim form As New HtmlForm()
            form.ID = "theForm"
            Controls.Add(form)
            Dim box As New TextBox()
            box.ID = "Picked"
            form.Controls.Add(box)
            Dim button As New UploadDialogButton()
            button.ID = "Browse"
            button.ControlToFill = "Picked"
            button.UploadDirectory = "~/files/"
            ' Each query key must name a public property of UploadDialogButton; its string value
            ' is converted to that property's type, so "AllowUpload=True" sets a Boolean True and
            ' "MaxBytes=100" a number.
            For Each key As String In Request.QueryString.AllKeys
                Dim prop = GetType(UploadDialogButton).GetProperty(key)
                prop.SetValue(button, Convert.ChangeType(Request.QueryString(key), prop.PropertyType), Nothing)
            Next
            ' The button is added to the form only after all its properties have been set.
            form.Controls.Add(button)
        End Sub
    End Class

    ''' <summary>A page that lists what the upload module stored: state|client name|field|error.</summary>
    Public Class StorePage
        Implements IHttpHandler, SessionState.IRequiresSessionState

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                ' Not reusable, so each request gets its own handler instance.
                Return False
            End Get
        End Property

        Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
            ' Writes one line for each file the upload module recorded for this request: state,
            ' client name, field name, and the exception message or an empty string, ending in a
            ' line feed.
            For Each f As UploadedFile In UploadModule.UploadedFiles
                context.Response.Write(f.State.ToString() & "|" & f.ClientName & "|" & f.FieldName & "|" & If(f.Exception Is Nothing, "", f.Exception.Message) & vbLf)
            Next
        End Sub
    End Class
End Namespace

Imports System.Collections.Specialized
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.UI


Namespace GoWeb

<Serializable()> _
Public Class GoWebImage
    Inherits Page

    ''' <summary>
    ''' Returns Nothing for a null or empty id, a missing table, or an entry that is not a GoView.
    ''' </summary>
    Public Overridable Function FindSessionView(ByVal id As String) As GoView
        If Not id Is Nothing AndAlso Not id.Length = 0 Then
            Dim views As Hashtable = TryCast(Session("MimeVex.GoWeb.GoViews"), Hashtable)
            If Not views Is Nothing Then
                Return TryCast(views(id), GoView)
            End If
        End If
        Return Nothing
    End Function

    Public Overridable Function FindSessionViewData(ByVal id As String) As String
        If Not id Is Nothing AndAlso Not id.Length = 0 Then
            Dim viewDatas As Hashtable = TryCast(Session("MimeVex.GoWeb.GoViewData"), Hashtable)
            If Not viewDatas Is Nothing Then
                Return TryCast(viewDatas(id), String)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Is compares object identity, so only the shared ImageFormat instances match here; an
    ''' ImageFormat built from a Guid falls through to the bare "image" type.
    ''' </summary>
    Friend Shared Function MimeType(ByVal view As GoView) As String
        Dim format As ImageFormat = view.ImageFormat

        If format Is ImageFormat.Jpeg Then
            Return "image/jpeg"

        ElseIf format Is ImageFormat.Png Then
            Return "image/x-png"

        ElseIf format Is ImageFormat.Gif Then
            Return "image/gif"

        ElseIf format Is ImageFormat.Tiff Then
            Return "image/tiff" ' image/x-tiff?

        ElseIf format Is ImageFormat.Exif Then
            Return "image/ief"

        ElseIf format Is ImageFormat.Emf Then
            Return "image/x-emf" ' image/x-img-emf?

        ElseIf format Is ImageFormat.Wmf Then
            Return "image/x-wmf" ' image/x-img-wmf?

        ElseIf format Is ImageFormat.Bmp Then
            Return "image/x-ms-bmp"

        ElseIf format Is ImageFormat.MemoryBmp Then
            Return "image/x-ms-bmp"

        Else
            Return "image"
        End If
    End Function

    ' if this page is on a public web server, you should have
    ' some kind of access control before looking at any sessions.
    Protected Overrides Sub OnLoad(ByVal evt As EventArgs)
        MyBase.OnLoad(evt)

        Dim webContext As HttpContext = HttpContext.Current
        If webContext Is Nothing Then
            ' can't do anything without a WebContext
            Return
        End If

        ' Any failure is only traced and swallowed; the response ends with whatever was already
        ' written.
        Try
            Dim goViewDataId As String = Request.Params("GoViewData")

            ' first, see if we want a view's data
            Dim goViewData As String = FindSessionViewData(goViewDataId)
            ' A view data request takes priority; when stored data exists for GoViewData, the
            ' GoView parameter is never read.
            If Not goViewData Is Nothing Then
                ' set standard HTTP/1.1 no-cache headers
                Response.Cache.SetCacheability(HttpCacheability.NoCache)

                ' set IE extension to HTTP/1.1 no-cache headers.
                Response.Cache.SetAllowResponseInBrowserHistory(True)

                ' set standard HTTP/1.0 no-cache header.
                Response.Cache.SetNoServerCaching()

                ' set the type of the response body
                Response.ContentType = "text/javascript"

                Dim responseEncoding As Encoding = Encoding.UTF8
                ' These platforms get ASCII, which turns every non-ASCII character in the data
                ' into "?".
                If Request.Browser.Platform = "Win98" OrElse Request.Browser.Platform = "WinME" Then
                    responseEncoding = Encoding.ASCII
                End If

                ' Closing the writer also closes the response output stream, so nothing can be
                ' written after it.
                Dim output As New StreamWriter(Response.OutputStream, responseEncoding)
                output.Write(goViewData)
                output.Close()

            Else
                ' check for a view
                Dim goViewId As String = Request.Params("GoView")
                Dim sessionView As GoView = FindSessionView(goViewId)
                If Not sessionView Is Nothing Then
                    ' set standard HTTP/1.1 no-cache headers
                    Response.Cache.SetCacheability(HttpCacheability.NoCache)

                    ' set IE extension to HTTP/1.1 no-cache headers.
                    Response.Cache.SetAllowResponseInBrowserHistory(True)

                    ' set standard HTTP/1.0 no-cache header.
                    Response.Cache.SetNoServerCaching()

                    ' set the type of the response body
                    Response.ContentType = MimeType(sessionView)

                    Dim goViewBitmap As Bitmap = Nothing
                    Dim requestQueryString As NameValueCollection = Request.Params
                    ' Only the presence of "image" matters; any value, even an empty one, selects
                    ' the image path.
                    If Not requestQueryString("image") Is Nothing Then
                        ' we want an image - this is the simplest case
                        ' we pass all the parameters along just in case the
                        ' GoView wants to use them.
                        goViewBitmap = sessionView.GetBitmapByRequest(requestQueryString)

                    Else
                        ' we want view data
                        Dim goViewDataDoPostBack As Boolean = Not requestQueryString("go") Is Nothing
                        ' The post-load step runs before the postback event, and the whole query
                        ' string is passed as the event argument, so the data rendered below
                        ' reflects the event's changes.
                        If goViewDataDoPostBack Then
                            ' do any post-load code before generating the data
                            sessionView.OnNoPostLoad()

                            ' do the postback event before rendering the data
                            sessionView.RaisePostBackEvent(Request.QueryString.ToString())
                        End If

                        Dim dataRenderer As GoViewDataRenderer = sessionView.DataRenderer
                        If goViewDataDoPostBack Then
                            dataRenderer.OnUpdated()
                        End If

                        ' The data is stored under the view id, so a later request with GoViewData
                        ' set to that id returns it as script.
                        Dim newGoViewData As String = dataRenderer.RenderData(False)

                        ' Store new view data in the session
                        StoreSessionViewData(goViewId, newGoViewData)

                        ' Get new bitmap - from the original GoView, not anything in the session.
                        goViewBitmap = sessionView.GetBitmap()
                    End If

                    ' Stream bitmap to browser
                    Try
                        ' Both paths end here, so a view data request still answers with the
                        ' bitmap, using the image MIME type set above.
                        goViewBitmap.Save(Response.OutputStream, sessionView.ImageFormat)

                    Catch saveException As Runtime.InteropServices.ExternalException
                        '' workaround Save(Stream,...) bug for png, gif and bmp - Save to MemoryStream instead
                        Dim bufferStream As New System.IO.MemoryStream()
                        ' The fallback buffers the whole encoded image in memory before copying it
                        ' to the response.
                        goViewBitmap.Save(bufferStream, sessionView.ImageFormat)
                        bufferStream.WriteTo(Response.OutputStream)
                    End Try
                End If
            End If

        Catch exc As Exception
            GoObject.Trace("GoWebImage.OnLoad: " & exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A null or empty id does nothing. Null data removes the entry, and the table is created only
    ''' when there is data to store.
    ''' </summary>
    Public Overridable Sub StoreSessionViewData(ByVal id As String, ByVal data As String)
        If Not id Is Nothing AndAlso Not id.Length = 0 Then
            Dim viewDatas As Hashtable = TryCast(Session("MimeVex.GoWeb.GoViewData"), Hashtable)

            ' if we already have a Hashtable stored in the session, use it.
            ' otherwise, create a new Hashtable and add it to the session.
            If Not viewDatas Is Nothing Then
                If data Is Nothing Then
                    viewDatas.Remove(id)
                Else
                    viewDatas(id) = data
                End If

            ElseIf Not data Is Nothing Then
                viewDatas = New Hashtable()
                viewDatas(id) = data
                Session("MimeVex.GoWeb.GoViewData") = viewDatas
            End If
        End If
    End Sub

End Class

End Namespace

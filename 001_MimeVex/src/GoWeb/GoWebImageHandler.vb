Imports System.Collections
Imports System.Collections.Specialized
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports System.Web.SessionState
Imports System.Text

Namespace GoWeb

   ''' <summary>
   ''' HTTP handler that serves data stored in the session. A GoViewData id returns script text, and
   ''' a GoView id returns the view's image. It needs session state to find either one.
   ''' </summary>
   <Serializable()> _
   Public Class GoWebImageHandler
      Implements IHttpHandler, IRequiresSessionState

      Const SessionGoViewDataName As String = "MimeVex.GoWeb.GoViewData"
      Const SessionGoViewName As String = "MimeVex.GoWeb.GoViews"

      ''' <summary>
      ''' Returns Nothing for an empty id, a missing session table, or an entry that is not a
      ''' GoView.
      ''' </summary>
      Public Overridable Function FindSessionView(ByVal context As HttpContext, ByVal id As String) As GoView
         If id Is Nothing OrElse id.Length = 0 Then
            Return Nothing
         End If
         Dim d As Hashtable = TryCast(context.Session(SessionGoViewName), Hashtable)
         If d IsNot Nothing Then
            Return TryCast(d(id), GoView)
         End If
         Return Nothing
      End Function

      Public Overridable Function FindSessionViewData(ByVal context As HttpContext, ByVal id As String) As String
         If id Is Nothing OrElse id.Length = 0 Then
            Return Nothing
         End If
         Dim d As Hashtable = TryCast(context.Session(SessionGoViewDataName), Hashtable)
         If d IsNot Nothing Then
            Return TryCast(d(id), String)
         End If
         Return Nothing
      End Function

      Public Overridable Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
         Try
            ' fetch data computed by a GoView.RenderData
            Dim paramValue As String = context.Request.Params("GoViewData")
            ' A stored data string takes precedence. The view branch runs only when no data is
            ' found under the GoViewData id.
            Dim data As String = Me.FindSessionViewData(context, paramValue)
            If data IsNot Nothing Then ' the data is static and not dependent on the current client size
               ' at this point we don't need to look at this request message any more
               context.Response.Cache.SetCacheability(HttpCacheability.NoCache)
               context.Response.Cache.SetAllowResponseInBrowserHistory(True)
               context.Response.Cache.SetNoServerCaching()
               context.Response.ContentType = "text/javascript"
               Dim responseEncoding As Encoding = System.Text.Encoding.UTF8
               If context.Request.Browser.Platform = "Win98" OrElse context.Request.Browser.Platform = "WinME" Then
                  ' the string that creates the Unicode byte Order Mark at the very beginning
                  ' of the response stream fails under IE (but oddly not in Firefox!) in Win98 and WinME
                  ' preferrably we'd use a context-based test like context.Request.Browser.SupportsUTF16Output
                  ' but that property no longer exists (maybe ever)
                  responseEncoding = Encoding.ASCII
               End If
               Dim sw As StreamWriter = New StreamWriter(context.Response.OutputStream, responseEncoding)
               sw.Write(data)
               ' Closing the writer flushes it and also closes the response output stream.
               sw.Close()
            Else
               ' From here on paramValue holds the GoView id, so the rendered data below is stored
               ' under the view's id.
               paramValue = context.Request.Params("GoView")
               Dim view As GoView = Me.FindSessionView(context, paramValue)
               If view IsNot Nothing Then
                  context.Response.Cache.SetCacheability(HttpCacheability.NoCache)
                  context.Response.Cache.SetAllowResponseInBrowserHistory(True)
                  context.Response.Cache.SetNoServerCaching()
                  context.Response.ContentType = GoWebImage.MimeType(view)
                  Dim map As Bitmap = Nothing
                  Dim ps As NameValueCollection = context.Request.Params
                  If ps("image") IsNot Nothing Then
                     map = view.GetBitmapByRequest(ps)
                  Else ' noscript
                     ' For a noscript request, a "go" parameter first replays the query string as
                     ' a postback event. The data is then rendered and stored for a later
                     ' GoViewData request.
                     Dim gotourl As Boolean = ps("go") IsNot Nothing
                     If gotourl Then
                        view.OnNoPostLoad() ' only firing the Load event
                        view.RaisePostBackEvent(context.Request.QueryString.ToString())
                     End If
                     Dim rend As GoViewDataRenderer = view.DataRenderer
                     If gotourl Then
                        rend.OnUpdated()
                     End If
                     data = rend.RenderData(False)
                     Me.StoreSessionViewData(context, paramValue, data)
                     map = view.GetBitmap()
                  End If
                  ' If the direct save throws ExternalException, the image is saved again into a
                  ' MemoryStream and that buffer is copied to the response.
                  Try
                     map.Save(context.Response.OutputStream, view.ImageFormat)
                  Catch ex As System.Runtime.InteropServices.ExternalException
                     ' in Windows 2000/Vista when map.Save is called twice, sometimes:
                     ' "System.Runtime.InteropServices.ExternalException: A generic error occurred in GDI+."
                     ' but only the first time--not if the save into the MemoryStream succeeded
                     Dim ms As MemoryStream = New MemoryStream()
                     map.Save(ms, view.ImageFormat)
                     ms.WriteTo(context.Response.OutputStream)
                  End Try
               End If
            End If
         Catch e As Exception
            ' Every exception is traced and swallowed. No error status is set here.
            GoObject.Trace("GoWebImageHandler.ProcessRequest: " & e.ToString())
         End Try
      End Sub

      ''' <summary>
      ''' Nothing as data removes the entry. The session table is created lazily, and only when
      ''' there is data to store.
      ''' </summary>
      Public Overridable Sub StoreSessionViewData(ByVal context As HttpContext, ByVal id As String, ByVal data As String)
         If id Is Nothing OrElse id.Length = 0 Then
            Return
         End If
         Dim d As Hashtable = TryCast(context.Session(SessionGoViewDataName), Hashtable)
         If d IsNot Nothing Then ' already there
            If data Is Nothing Then
               d.Remove(id)
            Else
               d(id) = data
            End If
         ElseIf data IsNot Nothing Then ' add this view to the session
            d = New Hashtable
            d(id) = data
            context.Session(SessionGoViewDataName) = d
         End If
      End Sub

      ''' <summary>
      ''' The handler keeps no per-request instance state, so one instance can serve many requests.
      ''' </summary>
      Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
         Get
            Return True
         End Get
      End Property
   End Class
End Namespace

Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Web
Imports System.Web.UI

Namespace GoWeb

    ''' <summary>
    ''' The page lifecycle of GoView: it takes its state from the copy kept in the HTTP session on
    ''' load, and on render writes the image, the script data and a new session copy.
    ''' </summary>
    Partial Public Class GoView

        ''' <summary>
        ''' With a copy in the session the view takes its state; otherwise the session starts and
        ''' the SessionStarted handlers fill the document.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Dim saved As GoView = Nothing
            If Context IsNot Nothing AndAlso Context.Session IsNot Nothing Then saved = FindSessionView()
            If saved IsNot Nothing Then
                LoadView(saved)
            Else
                RaiseSessionStarted()
            End If
            MyBase.OnLoad(e)
        End Sub

        ''' <summary>A postback view needs the page's __doPostBack function.</summary>
        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If Not NoPost AndAlso Page IsNot Nothing Then Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        ''' <summary>
        ''' Writes the script and CSS (once per page), the image, the view's script data and the
        ''' goInit call, then keeps a copy of the view in the session for the image requests.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim id As String = MakeSessionViewID()
            Dim disp As Rectangle = DisplayRectangle ' the conversions read the field it sets
            RenderScriptAndCss(writer)

            writer.AddAttribute(HtmlTextWriterAttribute.Id, SafeID)
            writer.AddAttribute(HtmlTextWriterAttribute.Src, ImagePage & "?GoView=" & HttpUtility.UrlEncode(id) & "&r=" & myRenderCount.ToString(CultureInfo.InvariantCulture))
            writer.AddAttribute(HtmlTextWriterAttribute.Width, CInt(Width.Value).ToString(CultureInfo.InvariantCulture))
            writer.AddAttribute(HtmlTextWriterAttribute.Height, CInt(Height.Value).ToString(CultureInfo.InvariantCulture))
            writer.AddAttribute(HtmlTextWriterAttribute.Alt, If(myAlt, ""))
            writer.AddAttribute(HtmlTextWriterAttribute.Border, "0")
            If Not String.IsNullOrEmpty(ToolTip) Then writer.AddAttribute(HtmlTextWriterAttribute.Title, ToolTip)
            If Not String.IsNullOrEmpty(CssClass) Then writer.AddAttribute(HtmlTextWriterAttribute.Class, CssClass)
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
            writer.WriteLine()

            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text/javascript")
            writer.RenderBeginTag(HtmlTextWriterTag.Script)
            writer.Write("var " & DataRenderer.GenerateViewRef() & "=new Object();" & ControlChars.Lf)
            writer.Write(DataRenderer.RenderData(True))
            writer.Write(GenerateNoPostInit() & ";" & ControlChars.Lf)
            writer.RenderEndTag()
            writer.WriteLine()

            myRenderCount += 1
            StoreSessionView()
        End Sub

        ''' <summary>The shared script and CSS, or links to ScriptFile/CssFile, once per request.</summary>
        Private Sub RenderScriptAndCss(ByVal writer As HtmlTextWriter)
            Const key As String = "MimeVex.GoWeb.ScriptRendered"
            Dim items As IDictionary = Nothing
            If Context IsNot Nothing Then items = Context.Items
            If items IsNot Nothing Then
                If items.Contains(key) Then Return
                items(key) = True
            End If
            If String.IsNullOrEmpty(CssFile) Then
                writer.Write("<style type=""text/css"">" & GoWebCss & "</style>" & ControlChars.Lf)
            Else
                writer.Write("<link rel=""stylesheet"" type=""text/css"" href=""" & ResolveUrl(CssFile) & """ />" & ControlChars.Lf)
            End If
            If String.IsNullOrEmpty(ScriptFile) Then
                writer.Write("<script type=""text/javascript"">" & ControlChars.Lf & GoWebJs & ControlChars.Lf & "</script>" & ControlChars.Lf)
            Else
                writer.Write("<script type=""text/javascript"" src=""" & ResolveUrl(ScriptFile) & """></script>" & ControlChars.Lf)
            End If
        End Sub

        ''' <summary>The browser script, read once from the assembly.</summary>
        Friend Shared ReadOnly Property GoWebJs() As String
            Get
                If myGoWebJs Is Nothing Then myGoWebJs = ReadResource("MimeVex.GoWeb.GoWeb.js")
                Return myGoWebJs
            End Get
        End Property

        Friend Shared ReadOnly Property GoWebCss() As String
            Get
                If myGoWebCss Is Nothing Then myGoWebCss = ReadResource("MimeVex.GoWeb.GoWeb.css")
                Return myGoWebCss
            End Get
        End Property

        Private Shared Function ReadResource(ByVal name As String) As String
            Using s As Stream = GetType(GoView).Assembly.GetManifestResourceStream(name)
                If s Is Nothing Then Return ""
                Using r As New StreamReader(s)
                    Return r.ReadToEnd()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Keeps a copy of this view under MakeSessionViewID(). Page unload disposes the page's
        ''' instance (and clears its document), so the copy is made through the view's own
        ''' serialisation.
        ''' </summary>
        Public Overridable Sub StoreSessionView()
            If HttpContext.Current Is Nothing OrElse HttpContext.Current.Session Is Nothing Then Return
            Dim table As Hashtable = GetSessionViewsTable()
            Dim id As String = MakeSessionViewID()
            Dim self As GoOverview = TryCast(Me, GoOverview)
            If self IsNot Nothing AndAlso self.Observed IsNot Nothing Then self.Observed.MakeSessionViewID()
            Dim copy As GoView = MakeSessionCopy()
            table(id) = copy
            ' an overview's copy observes the observed view's copy, whichever is stored first
            For Each v As Object In New ArrayList(table.Values)
                Dim ov As GoOverview = TryCast(v, GoOverview)
                If ov IsNot Nothing AndAlso ov.Observed IsNot Nothing AndAlso ov.Observed.MakeSessionViewID() = id Then ov.Observed = copy
            Next
            Dim cov As GoOverview = TryCast(copy, GoOverview)
            If cov IsNot Nothing AndAlso cov.Observed IsNot Nothing Then
                Dim obs As GoView = TryCast(table(cov.Observed.MakeSessionViewID()), GoView)
                If obs IsNot Nothing Then cov.Observed = obs
            End If
        End Sub

        Public Function MakeSessionCopy() As GoView
            Dim f As New BinaryFormatter()
            Using ms As New MemoryStream()
                f.Serialize(ms, Me)
                ms.Position = 0
                Return CType(f.Deserialize(ms), GoView)
            End Using
        End Function

        ''' <summary>The deserialisation constructor does not listen to the document: attach it here.</summary>
        <OnDeserialized()> _
        Private Sub OnDeserializedView(ByVal context As StreamingContext)
            If myDocument IsNot Nothing Then
                RemoveHandler myDocument.Changed, myDocChangedEventHandler
                AddHandler myDocument.Changed, myDocChangedEventHandler
            End If
        End Sub

    End Class

End Namespace

Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI.VB

    ''' <summary>
    ''' An editor for a block of text or HTML: a text area whose Content comes back on postback.
    ''' </summary>
    <ToolboxData("<{0}:WebEditor runat=server></{0}:WebEditor>"), DefaultProperty("Content")> _
    Public Class WebEditor
        Inherits MimeVex.Web.UI.WebControl
        Implements IPostBackDataHandler

        Public Sub New()
            ' The control renders a textarea, so Content goes between the tags rather than into a
            ' value attribute.
            MyBase.New(HtmlTextWriterTag.Textarea)
        End Sub

        <Category("Data"), DefaultValue("")> _
        Public Property Content() As String
            Get
                Dim s As String = CType(ViewState("Content"), String)
                Return If(s IsNot Nothing, s, String.Empty)
            End Get
            Set(ByVal value As String)
                ViewState("Content") = value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            ' The name is the UniqueID, so the posted text arrives under the key the page passes
            ' to LoadPostData.
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            ' The text is encoded so that HTML in Content shows as text in the textarea. The
            ' browser posts it back decoded.
            writer.WriteEncodedText(Content)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(postDataKey)
            ' A disabled editor ignores the post and keeps the Content from ViewState. True is
            ' returned only for a real change.
            If Not Enabled OrElse posted Is Nothing OrElse posted = Content Then Return False
            Content = posted
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class
End Namespace

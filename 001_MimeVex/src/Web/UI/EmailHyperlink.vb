Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI
    ''' <summary>
    ''' A hyperlink to mailto: Email; Text shows the address unless it is set.
    ''' </summary>
    <ToolboxData("<{0}:EmailHyperlink runat=server></{0}:EmailHyperlink>"), DefaultProperty("Email"), _
     ControlBuilder(GetType(EmailHyperlinkBuilder))> _
    Public Class EmailHyperlink
        Inherits HyperLink

        <Bindable(True), Category("Appearance"), DefaultValue("")> _
        Public Property Email() As String
            Get
                Dim o As Object = ViewState("Email")
                ' A missing ViewState entry reads as "", so Email is never Nothing.
                Return If(o Is Nothing, "", CStr(o))
            End Get
            Set(ByVal Value As String)
                ViewState("Email") = Value
            End Set
        End Property

        <Bindable(True), Category("Appearance"), DefaultValue("")> _
        Public Overrides Property Text() As String
            Get
                Dim t As String = MyBase.Text
                ' Falls back to the address only while the base Text is empty. With Email set and
                ' Text blank, the link shows the Email value.
                Return If(t = "", Email, t)
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            ' Rebuilt from Email on every render, before the base writes its attributes, so any
            ' NavigateUrl set by the page is replaced. An empty Email gives just "mailto:".
            NavigateUrl = "mailto:" & Email
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class
End Namespace

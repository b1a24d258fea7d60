' Design-time support for the RapidSpellWeb control. It renders the control's design preview,
' shows a placeholder when that preview comes out empty, and adds a verb that opens a help form.
Imports System.Web.UI
Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Forms

Imports System.ComponentModel.Design

Namespace RapidSpell

Friend Class RapidSpellWebDesigner
    Inherits System.Web.UI.Design.ControlDesigner

    Public Overrides Function GetDesignTimeHtml() As String
        Dim sw As New StringWriter()
        Dim tw As New HtmlTextWriter(sw)

        ' Unlike the inline designer, this one reads the component on every call instead of
        ' caching it in Initialize.
        Dim R As RapidSpellWeb = DirectCast(Component, RapidSpellWeb)
        R.RenderBeginTag(tw)
        R.RenderForDesign(tw)
        R.RenderEndTag(tw)

        Return sw.ToString()
    End Function

    Protected Overrides Function GetEmptyDesignTimeHtml() As String
        Dim t As RapidSpellWeb = DirectCast(Component, RapidSpellWeb)

        ' The placeholder is a fixed 330 by 202 bordered table, regardless of the control's
        ' settings.
        Return "<table border=1 width=330 height=202>" & _
                "<tr><td>Empty</td></tr>" & _
                "</table>"

    End Function

    Public Overrides Sub Initialize(ByVal component As IComponent)
        MyBase.Initialize(component)

        Verbs.AddRange(New DesignerVerb() {New DesignerVerb("How to set-up spell checking", AddressOf OnHelp)})

    End Sub

    Private Sub OnHelp(ByVal sender As Object, ByVal e As EventArgs)

        ' Create the help form.
        Dim form1 As New MimeVex.RapidSpell.Design.RSWLHelpForm
        ' The form is shown modeless and on top, so the designer stays usable while it is open.
        form1.TopMost = True

        ' Show the form.
        form1.Show()

    End Sub

    ''' <summary>
    ''' Returning True makes the design preview wait until the designer has finished loading.
    ''' </summary>
    Public Overrides ReadOnly Property DesignTimeHtmlRequiresLoadComplete() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
End Namespace

Imports System.ComponentModel.Design
Imports System.IO
Imports System.Web.UI

Namespace RapidSpell.Design
    ''' <summary>
    ''' Shows RapidSpellWebMultiple's button at design time, with a verb opening the help window.
    ''' </summary>
    Public Class RapidSpellWebMultipleDesigner
        Inherits System.Web.UI.Design.ControlDesigner

        ''' <summary>
        ''' Gives the page designer the HTML for a RapidSpellWebMultiple by rendering the control
        ''' itself, and adds a designer verb that opens a help window.
        ''' </summary>
        Private _multiple As RapidSpellWebMultiple

        Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
            ' The cast throws when the designer is attached to any other component type. The field
            ' is set before the base Initialize runs.
            _multiple = CType(component, RapidSpellWebMultiple)
            MyBase.Initialize(component)
            Me.Verbs.Add(New DesignerVerb("How to set-up spell checking", New EventHandler(AddressOf OnHelp)))
        End Sub

        Public Overrides Function GetDesignTimeHtml() As String
            Dim stringWriter As New StringWriter
            Dim writer As New HtmlTextWriter(stringWriter)
            ' Writes the control's opening tag, its design-mode content and its closing tag into
            ' one string.
            _multiple.RenderBeginTag(writer)
            _multiple.RenderForDesign(writer)
            _multiple.RenderEndTag(writer)
            Return stringWriter.ToString
        End Function

        Private Sub OnHelp(ByVal sender As Object, ByVal e As EventArgs)
            ' Shown modeless and kept on top, so the designer stays usable while the help is open.
            Dim frm As New HelpForm
            frm.TopMost = True
            frm.Show()
        End Sub
    End Class
End Namespace

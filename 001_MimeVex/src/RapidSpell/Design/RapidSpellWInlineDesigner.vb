' Design-time support for the RapidSpellWInline control. Initialize stores the control and adds a
' help verb, GetDesignTimeHtml draws its preview, and PreFilterProperties routes TextComponentID
' through this designer so that a converter can be attached. Initialize must run before the other
' members because each of them reads the stored control field.
Imports System.Web.UI
Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Forms
Imports MimeVex.Web.UI


Imports System.ComponentModel.Design

Namespace RapidSpell.Design


Friend Class RapidSpellWInlineDesigner
    Inherits System.Web.UI.Design.ControlDesigner


    Private _rapidSpellWInline As RapidSpellWInline

    Public Overrides Function GetDesignTimeHtml() As String
        Dim sw As New StringWriter()
        Dim tw As New HtmlTextWriter(sw)

        ' The design markup is written between the control's own begin and end tags, so the
        ' preview is wrapped in the same outer element the control renders.
        _rapidSpellWInline.RenderBeginTag(tw)
        _rapidSpellWInline.RenderForDesign(tw)
        _rapidSpellWInline.RenderEndTag(tw)

        Return sw.ToString()

    End Function

    Public Overrides Sub Initialize(ByVal component As IComponent)
        ' DirectCast throws if this designer is attached to a component of any other type.
        _rapidSpellWInline = _
          DirectCast(component, RapidSpellWInline)
        MyBase.Initialize(component)
        Verbs.AddRange(New DesignerVerb() _
          {New DesignerVerb("How to set-up spell checking", _
          AddressOf OnHelp)})
    End Sub

    Private Sub OnHelp(ByVal sender As Object, ByVal e As EventArgs)
        ' The form is shown modeless and on top, so the designer stays usable while the form is
        ' open.
        Dim f As New RSWIHelpForm
        f.TopMost = True
        f.Show()
    End Sub

    Protected Overrides Sub PreFilterProperties(ByVal properties As System.Collections.IDictionary)
        MyBase.PreFilterProperties(properties)
        Dim pd As PropertyDescriptor = DirectCast(properties.Item("TextComponentID"), PropertyDescriptor)

        If Not pd Is Nothing Then
            ' The replacement descriptor is declared on this designer type, so the property grid
            ' reads and writes TextComponentID through the designer property below, which forwards
            ' to the control, with TextComponentIDConverter attached.
            pd = TypeDescriptor.CreateProperty(Me.GetType(), pd, New Attribute() {New TypeConverterAttribute(GetType(TextComponentIDConverter))})
            properties("TextComponentID") = pd
        End If

    End Sub

    'So designer can get access to RSWI public helper page property for use in control
    Public Property RapidSpellWInlineHelperPage() As String
        Get
            Return _rapidSpellWInline.RapidSpellWInlineHelperPage
        End Get
        Set(ByVal Value As String)
            _rapidSpellWInline.RapidSpellWInlineHelperPage = Value
        End Set
    End Property

    'So designer can get access to RSWI public TextComponent ID property for use in control
    Public Property TextComponentID() As String
        Get
            Return _rapidSpellWInline.TextComponentID
        End Get
        Set(ByVal Value As String)
            _rapidSpellWInline.TextComponentID = Value
        End Set
    End Property

End Class
End Namespace

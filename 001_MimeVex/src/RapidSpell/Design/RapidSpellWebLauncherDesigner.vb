' Design-time support for RapidSpellWebLauncher. Initialize stores a typed reference to the
' component and adds a designer verb that opens a help form. GetDesignTimeHtml renders the
' launcher's begin tag, design content and end tag into a string. PreFilterProperties swaps the
' type converter on TextComponentName, and the two properties forward reads and writes to the
' launcher. Initialize must run first, because the other members dereference the stored reference.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.Design

Imports MimeVex.Web.UI

Namespace RapidSpell.Design

  Class RapidSpellWebLauncherDesigner
    Inherits ControlDesigner

    Private _rapidSpellWebLauncher As RapidSpellWebLauncher

    Public Overrides Function GetDesignTimeHtml() As String
      Dim stringWriter As New StringWriter
      Dim hypertextWriter As New HtmlTextWriter(stringWriter)
      _rapidSpellWebLauncher.RenderBeginTag(hypertextWriter)
      _rapidSpellWebLauncher.RenderForDesign(hypertextWriter)
      _rapidSpellWebLauncher.RenderEndTag(hypertextWriter)

      Return stringWriter.ToString
    End Function

    Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
      ' The cast happens before MyBase.Initialize. CType throws InvalidCastException if the
      ' designer is attached to any other component type.
      _rapidSpellWebLauncher = CType(component, RapidSpellWebLauncher)

      MyBase.Initialize(component)

      Me.Verbs.AddRange(New DesignerVerb() {New DesignerVerb("How to set-up spell checking", New EventHandler(AddressOf OnHelp))})

    End Sub

    Private Sub OnHelp(ByVal sender As Object, ByVal e As EventArgs)
      Dim frm As New RSWLHelpForm
      ' Show opens the form non-modally, and TopMost keeps it above the designer window while the
      ' user goes on working.
      frm.TopMost = True
      frm.Show()
    End Sub

    Protected Overrides Sub PreFilterProperties(ByVal properties As System.Collections.IDictionary)
      MyBase.PreFilterProperties(properties)


      Dim property_TextComponentName As PropertyDescriptor = DirectCast(properties("TextComponentName"), PropertyDescriptor)

      ' When the property is present, CreateProperty makes a copy of its descriptor with a
      ' TypeConverterAttribute added, so the Properties window uses TextComponentNameConverter for
      ' it. When it is absent, the dictionary is left as it is.
      If (Not (property_TextComponentName) Is Nothing) Then
        property_TextComponentName = TypeDescriptor.CreateProperty(Me.GetType, property_TextComponentName, New Attribute() {New TypeConverterAttribute(GetType(TextComponentNameConverter))})
        properties("TextComponentName") = property_TextComponentName
      End If
    End Sub

#Region "Properties"

    Public Property RapidSpellWebPage() As String
      Get
        Return _rapidSpellWebLauncher.RapidSpellWebPage
      End Get
      Set(ByVal value As String)
        _rapidSpellWebLauncher.RapidSpellWebPage = value
      End Set
    End Property

    Public Property TextComponentName() As String
      Get
        Return _rapidSpellWebLauncher.TextComponentName
      End Get
      Set(ByVal value As String)
        _rapidSpellWebLauncher.TextComponentName = value
      End Set
    End Property

#End Region
  End Class
End Namespace

' An HTML input button that also carries style and image settings, so a parent control can expose
' it as an expandable nested property. Style settings are kept in a private Style object, and
' image URLs are kept in a three-slot array. At render time the style is handed to the control's
' Style collection and the CSS class is synced to the class attribute. The button then renders in
' one of two ways: as the normal input element, or, when a mouse-out image is set, as a scripted
' image link that swaps between up to three images.
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Web.UI.Design

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing.Design

#Region "RSButton"
Namespace RapidSpell

<ParseChildren(True), System.ComponentModel.TypeConverter(GetType(ExpandableObjectConverter)), ControlBuilder(GetType(RSGenericBuilder))> _
     Public Class RSButton
    Inherits System.Web.UI.HtmlControls.HtmlInputButton

    ''' <summary>
    ''' Slot 0 holds the mouse-out image, slot 1 the mouse-over image and slot 2 the mouse-down
    ''' image, matching the three image properties below.
    ''' </summary>
    Private _buttonImages As String() = New String(2) {}
    Private _style As New System.Web.UI.WebControls.Style
    Friend IsDesignTime As Boolean = False

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The type string goes to the HtmlInputButton constructor, which sets the input element's type
    ''' attribute.
    ''' </summary>
    Public Sub New(ByVal type As String)
        MyBase.New(type)
    End Sub

    ''' <summary>
    ''' The ID is hidden from designer serialization, so it is not written out as part of the
    ''' parent's nested property.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
           Public Overrides Property ID() As String
        Get
            Return MyBase.ID
        End Get
        Set(ByVal Value As String)
            MyBase.ID = Value
        End Set
    End Property

    ''' <summary>
    ''' While the value stays at its default of 0 and the setter has not run, no TabIndex attribute
    ''' is rendered.
    ''' </summary>
    Private _tabIndex As Short = 0

    <NotifyParentProperty(True)> _
    <Description("The button tab index. ")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property TabIndex() As Short
        Get
            Return _tabIndex
        End Get
        Set(ByVal Value As Short)
            _tabIndex = Value
            ' The old attribute is removed before the new one is added, so that repeated sets
            ' leave a single TabIndex attribute with the latest value. The getter reads only the
            ' field, so a TabIndex attribute set directly on Attributes is not reflected there.
            Me.Attributes.Remove("TabIndex")
            Me.Attributes.Add("TabIndex", Convert.ToString(_tabIndex))
        End Set
    End Property


    <Category("Appearance"), NotifyParentProperty(True), Description("The button image URL. This is for mouse down (click) and is optional."), PersistenceMode(PersistenceMode.Attribute)> _
    Public Property ImageMouseDown() As String
        Get
            Return _buttonImages(2)
        End Get
        Set(ByVal Value As String)
            _buttonImages(2) = Value
        End Set
    End Property
    <Category("Appearance"), NotifyParentProperty(True), Description("The button image URL. This is for mouse out (ie. not mouse over) and is optional."), PersistenceMode(PersistenceMode.Attribute)> _
   Public Property ImageMouseOut() As String
        Get
            Return _buttonImages(0)
        End Get
        Set(ByVal Value As String)
            _buttonImages(0) = Value
        End Set
    End Property
    <Category("Appearance"), NotifyParentProperty(True), Description("The button image URL. This is for mouse over and is optional."), PersistenceMode(PersistenceMode.Attribute)> _
   Public Property ImageMouseOver() As String
        Get
            Return _buttonImages(1)
        End Get
        Set(ByVal Value As String)
            _buttonImages(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored in the private Style object and copied to the class attribute only in
    ''' Render.
    ''' </summary>
    <Description("The CssClass of this control. "), PersistenceMode(PersistenceMode.Attribute), NotifyParentProperty(True)> _
 Public Property CssClass() As String
        Get
            Return _style.CssClass
        End Get

        Set(ByVal Value As String)
            _style.CssClass = Value
        End Set

    End Property

    <NotifyParentProperty(True)> _
    <DescriptionAttribute("Gets the font properties associated with the Web server control.")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    <PersistenceMode(PersistenceMode.Attribute)> _
    Public ReadOnly Property Font() As FontInfo
        Get
            Return _style.Font()
        End Get

    End Property

    <NotifyParentProperty(True)> _
    <DescriptionAttribute("Gets or sets the foreground color of the Web server control.")> _
    <PersistenceMode(PersistenceMode.Attribute)> _
    Public Property ForeColor() As System.Drawing.Color
        Get
            Return _style.ForeColor()
        End Get

        Set(ByVal Value As System.Drawing.Color)
            _style.ForeColor() = Value
        End Set

    End Property

    <NotifyParentProperty(True)> _
    <DescriptionAttribute("Gets or sets the background color of the Web server control.")> _
    <PersistenceMode(PersistenceMode.Attribute)> _
    Public Property BackColor() As System.Drawing.Color
        Get
            Return _style.BackColor()
        End Get

        Set(ByVal Value As System.Drawing.Color)
            _style.BackColor() = Value
        End Set

    End Property

    <NotifyParentProperty(True)> _
    <DescriptionAttribute("Gets or sets the border color of the Web server control.")> _
    <PersistenceMode(PersistenceMode.Attribute)> _
    Public Property BorderColor() As System.Drawing.Color
        Get
            Return _style.BorderColor()
        End Get

        Set(ByVal Value As System.Drawing.Color)
            _style.BorderColor() = Value
        End Set

    End Property

    <NotifyParentProperty(True)> _
    <DescriptionAttribute("Gets or sets the border style of the Web server control.")> _
    <PersistenceMode(PersistenceMode.Attribute)> _
    Public Property BorderStyle() As System.Web.UI.WebControls.BorderStyle
        Get
            Return _style.BorderStyle()
        End Get

        Set(ByVal Value As System.Web.UI.WebControls.BorderStyle)
            _style.BorderStyle() = Value
        End Set

    End Property

    <NotifyParentProperty(True)> _
    <DescriptionAttribute("Gets or sets the border width of the Web server control.")> _
    <PersistenceMode(PersistenceMode.Attribute)> _
    Public Property BorderWidth() As Unit
        Get
            Return _style.BorderWidth()
        End Get

        Set(ByVal Value As Unit)
            _style.BorderWidth() = Value
        End Set

    End Property


    <NotifyParentProperty(True)> _
      <DescriptionAttribute("Gets or sets the width of the Web server control.")> _
      <PersistenceMode(PersistenceMode.Attribute)> _
      Public Property Width() As Unit
        Get
            Return _style.Width()
        End Get

        Set(ByVal Value As Unit)
            _style.Width() = Value
        End Set

    End Property

    <NotifyParentProperty(True)> _
      <DescriptionAttribute("Gets or sets the height of the Web server control.")> _
    <PersistenceMode(PersistenceMode.Attribute)> _
    Public Property Height() As Unit
        Get
            Return _style.Height()
        End Get

        Set(ByVal Value As Unit)
            _style.Height() = Value
        End Set

    End Property

    <NotifyParentProperty(True)> _
      <DescriptionAttribute("The button text. ")> _
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   <PersistenceMode(PersistenceMode.Attribute)> _
    Public Overrides Property Value() As String
        Get
            Return MyBase.Value
        End Get
        Set(ByVal Value As String)
            MyBase.Value = Value
        End Set
    End Property

    <NotifyParentProperty(True)> _
  <DescriptionAttribute("Whether to render this control.")> _
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
<PersistenceMode(PersistenceMode.Attribute)> _
 Public Overrides Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' The style hand-off runs first, so whatever it places on Style is in place before either
    ''' rendering path writes output.
    ''' </summary>
    Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
        StyleCSSStyleCollectionMerger.SetCollection(_style, Me.Style())
        ' An empty CssClass removes any class attribute left over from an earlier setting, rather
        ' than rendering an empty one.
        If Not CssClass Is Nothing AndAlso CssClass <> "" Then
            Attributes("class") = CssClass
        Else
            Attributes.Remove("class")
        End If

        ' An explicit ID attribute is kept as it is; otherwise ClientID is used, which matches the
        ' prefix of the script variables below.
        If Me.Attributes().Item("ID") Is Nothing Then
            Me.Attributes.Add("ID", Me.ClientID)
        End If

        ' Image mode is chosen by ImageMouseOut alone. Setting only the over or down image still
        ' renders the plain input button.
        If Not ImageMouseOut Is Nothing AndAlso ImageMouseOut <> "" Then

            ' This script creates three Image objects named after ClientID. Empty over and down
            ' URLs fall back to the out image. For example, with ClientID "btn1" and only "a.gif"
            ' set, btn1Out, btn1Over and btn1Down all load "a.gif".
            output.Write("<script>" & ClientID & "Out=new Image();" & ClientID & "Out.src=""" & _buttonImages(0) & """;" & ClientID & "Over=new Image();" & ClientID & "Over.src=""" & If(_buttonImages(1) <> Nothing AndAlso _buttonImages(1) <> "", _buttonImages(1), _buttonImages(0)) & """;" & ClientID & "Down=new Image();" & ClientID & "Down.src=""" & If(_buttonImages(2) <> Nothing AndAlso _buttonImages(2) <> "", _buttonImages(2), _buttonImages(0)) & """;</script>")

            ' The onClick attribute becomes a javascript: href on the link. Mouse up restores the
            ' over image because the pointer is still on the button. Only the class attribute is
            ' copied to the img, so the input element and its other attributes are not emitted in
            ' this mode.
            output.Write("<a href=""javascript:" & Attributes("onClick") & """><img border='0' src=""" & _buttonImages(0) & """ onMouseOver=""this.src=" & ClientID & "Over.src"" onMouseOut=""this.src=" & ClientID & "Out.src"" onMouseDown=""this.src=" & ClientID & "Down.src"" onMouseUp=""this.src=" & ClientID & "Over.src"" " & If(Not Attributes("class") Is Nothing, "class=""" & Attributes("class") & """", "") & "></a>")

        Else

            MyBase.Render(output)
        End If

    End Sub

End Class
End Namespace
#End Region

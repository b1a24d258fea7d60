' Renders an HTML select element whose colors, border, size, font and CSS class are kept in a
' private WebControls Style object instead of the control's own style collection. Each appearance
' property reads and writes that Style object. Render passes it and the control's Style collection
' to StyleCSSStyleCollectionMerger.SetCollection, then sets or removes the class attribute, and
' only then calls the base render. TabIndex works differently: its setter writes the value into
' the Attributes collection at once.
Imports System.Web.UI
Imports MimeVex.RapidSpell.CSS

Namespace RapidSpell
    <ControlBuilder(GetType(RSGenericBuilder))> _
 Public Class RSSelect
        Inherits System.Web.UI.HtmlControls.HtmlSelect


        ''' <summary>
        ''' Holds every appearance value exposed by the properties below. Render is the only place
        ''' where it reaches the output.
        ''' </summary>
        Private _style As System.Web.UI.WebControls.Style
        ''' <summary>
        ''' Mirrors the TabIndex attribute. Until the setter runs, no TabIndex attribute is written,
        ''' even though the getter reports 0.
        ''' </summary>
        Private _tabIndex As Short = 0

        Public Sub New()
            MyBase.New()
            ' Created here because every property accessor and Render dereference it without a
            ' null check.
            _style = New System.Web.UI.WebControls.Style
        End Sub

        Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
            ' Must run before MyBase.Render so the emitted style attribute reflects the latest
            ' property values.
            StyleCSSStyleCollectionMerger.SetCollection(_style, Me.Style)
            ' With an empty or Nothing CssClass, the class attribute is removed. A class attribute
            ' given directly in markup is therefore dropped unless CssClass is set.
            If CssClass IsNot Nothing AndAlso CssClass <> "" Then
                Me.Attributes("class") = CssClass
            Else
                Me.Attributes.Remove("class")
            End If

            ' The base render emits the select tag using the Attributes and Style collections
            ' prepared above.
            MyBase.Render(output)
        End Sub

        <System.ComponentModel.NotifyParentProperty(True), _
        System.Web.UI.PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
        System.ComponentModel.DescriptionAttribute("Gets or sets the background color of the Web server control.")> _
      Public Property BackColor() As System.Drawing.Color
            Get
                Return _style.BackColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                _style.BackColor = value
            End Set
        End Property
        <System.Web.UI.PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
        System.ComponentModel.DescriptionAttribute("Gets or sets the border color of the Web server control."), _
        System.ComponentModel.NotifyParentProperty(True)> _
        Public Property BorderColor() As System.Drawing.Color
            Get
                Return _style.BorderColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                _style.BorderColor = value
            End Set
        End Property
        <System.ComponentModel.DescriptionAttribute("Gets or sets the border style of the Web server control."), _
      System.Web.UI.PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
      System.ComponentModel.NotifyParentProperty(True)> _
      Public Property BorderStyle() As System.Web.UI.WebControls.BorderStyle
            Get
                Return _style.BorderStyle
            End Get
            Set(ByVal value As System.Web.UI.WebControls.BorderStyle)
                _style.BorderStyle = value
            End Set
        End Property
        <System.ComponentModel.NotifyParentProperty(True), _
    System.Web.UI.PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
    System.ComponentModel.DescriptionAttribute("Gets or sets the border width of the Web server control.")> _
        Public Property BorderWidth() As System.Web.UI.WebControls.Unit
            Get
                Return _style.BorderWidth
            End Get
            Set(ByVal value As System.Web.UI.WebControls.Unit)
                _style.BorderWidth = value
            End Set
        End Property
        <System.ComponentModel.NotifyParentProperty(True), _
        System.Web.UI.PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
    System.ComponentModel.DescriptionAttribute("The CssClass of this control. ")> _
        Public Property CssClass() As String
            Get
                Return _style.CssClass
            End Get
            Set(ByVal value As String)
                _style.CssClass = value
            End Set
        End Property
        ''' <summary>
        ''' Read-only: callers change sub-properties such as Font.Bold. Content serialization lets
        ''' the designer persist those sub-properties.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), _
    System.Web.UI.PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
    System.ComponentModel.DescriptionAttribute("Gets the font properties associated with the Web server control."), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Font() As System.Web.UI.WebControls.FontInfo
            Get
                Return _style.Font
            End Get
        End Property
        <System.ComponentModel.NotifyParentProperty(True), _
        System.Web.UI.PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
        System.ComponentModel.DescriptionAttribute("Gets or sets the foreground color of the Web server control.")> _
        Public Property ForeColor() As System.Drawing.Color
            Get
                Return _style.ForeColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                _style.ForeColor = value
            End Set
        End Property
        <System.ComponentModel.NotifyParentProperty(True), _
        System.Web.UI.PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
        System.ComponentModel.DescriptionAttribute("Gets or sets the height of the Web server control.")> _
        Public Property Height() As System.Web.UI.WebControls.Unit
            Get
                Return _style.Height
            End Get
            Set(ByVal value As System.Web.UI.WebControls.Unit)
                _style.Height = value
            End Set
        End Property
        ''' <summary>
        ''' Hidden from designer serialization, so only an explicit assignment sets it.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), _
    System.ComponentModel.DescriptionAttribute("The button tab index. "), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property TabIndex() As Short
            Get
                Return _tabIndex
            End Get
            Set(ByVal value As Short)
                _tabIndex = value
                ' Removing first leaves one entry holding the latest value. For example, setting 3
                ' and then 5 renders TabIndex="5".
                Me.Attributes.Remove("TabIndex")
                Me.Attributes.Add("TabIndex", Convert.ToString(_tabIndex))
            End Set
        End Property
        <System.ComponentModel.NotifyParentProperty(True), _
        System.Web.UI.PersistenceModeAttribute(System.Web.UI.PersistenceMode.Attribute), _
        System.ComponentModel.DescriptionAttribute("Gets or sets the width of the Web server control.")> _
        Public Property Width() As System.Web.UI.WebControls.Unit
            Get
                Return _style.Width
            End Get
            Set(ByVal value As System.Web.UI.WebControls.Unit)
                _style.Width = value
            End Set
        End Property

    End Class

End Namespace

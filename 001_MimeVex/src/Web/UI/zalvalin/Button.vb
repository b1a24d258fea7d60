' Holds five string settings for a button (three CSS class names, a height and a width) and
' renders them as an ntb:ComboButton element. Render writes the element's opening tag, hands the
' object to Combo.WriteObjectProperties, then closes the element and ends the line.
Namespace Web.UI.zalvalin
''' <summary>
''' The ExpandableObjectConverter lets a designer's property grid expand this object to edit its
''' properties in place.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Class [Button]
#Region "Class data Protected,Public,Friend"

#End Region
#Region "Class data Private Not Public Available"

	''' <summary>
	''' Each setting starts as an empty string, matching the DefaultValue("") on its property, so
	''' unset values never need a null check.
	''' </summary>
	Private m_CSSClassName As String = String.Empty
	Private m_DefaultCSSClassName As String = String.Empty
	Private m_Height As String = String.Empty
	Private m_PressedCSSClassName As String = String.Empty
	Private m_Width As String = String.Empty

#End Region
#Region "Class Methods Public,Friend,Protected"
	'** INPUT		: output - HtmlTextWriter object, inDesignMode - design mode flag
	Friend Sub Render(ByVal output As System.Web.UI.HtmlTextWriter, _
	  ByVal inDesignMode As Boolean)
		' In design mode only a plain text placeholder is written, and no markup is produced.
		If (inDesignMode) Then
			output.Write("Button in design mode")
			Return
		End If
		' WriteBeginTag leaves the opening tag unclosed, so Combo.WriteObjectProperties must run
		' before TagRightChar is written. Anything it writes after the closing bracket would land
		' in the element's body instead.
		output.WriteBeginTag("ntb:ComboButton")
		Combo.WriteObjectProperties(output, Me)
		output.Write(System.Web.UI.HtmlTextWriter.TagRightChar)
		output.WriteEndTag("ntb:ComboButton")
		output.Write(output.NewLine)
	End Sub 'End Of Method
#End Region
#Region "Properties Public,Friend"
	''' <summary>
	''' NotifyParentProperty and RefreshProperties.Repaint make a designer refresh its display when
	''' this value changes.
	''' </summary>
	<System.ComponentModel.NotifyParentProperty(True), _
	System.ComponentModel.DefaultValue(""), _
	System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.Repaint)> _
	Public Property CSSClassName() As String
		Get
			Return m_CSSClassName
		End Get
		Set(ByVal value As String)
			m_CSSClassName = value
		End Set
	End Property
	<System.ComponentModel.NotifyParentProperty(True), _
	System.ComponentModel.DefaultValue(""), _
	System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.Repaint)> _
	Public Property DefaultCSSClassName() As String
		Get
			Return m_DefaultCSSClassName
		End Get
		Set(ByVal value As String)
			m_DefaultCSSClassName = value
		End Set
	End Property
	<System.ComponentModel.NotifyParentProperty(True), _
	System.ComponentModel.DefaultValue(""), _
	System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.Repaint)> _
	Public Property Height() As String
		Get
			Return m_Height
		End Get
		Set(ByVal value As String)
			m_Height = value
		End Set
	End Property
	<System.ComponentModel.NotifyParentProperty(True), _
	System.ComponentModel.DefaultValue(""), _
	System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.Repaint)> _
	Public Property PressedCSSClassName() As String
		Get
			Return m_PressedCSSClassName
		End Get
		Set(ByVal value As String)
			m_PressedCSSClassName = value
		End Set
	End Property
	<System.ComponentModel.NotifyParentProperty(True), _
	System.ComponentModel.DefaultValue(""), _
	System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.Repaint)> _
	Public Property Width() As String
		Get
			Return m_Width
		End Get
		Set(ByVal value As String)
			m_Width = value
		End Set
	End Property
#End Region
#Region "Properties Private,Protected Not Private,Public,Friend"

#End Region
End Class 'End of Class
End Namespace

' Defines the item objects that a toolbar's properties hold and that the designer edits.
' ListItemObject gives every item an Id, a Tag and an Enabled flag. ListItem adds text, value,
' image URL, tooltip and selection. Distance, built on ToolbarObject, adds a width and a
' background flag. Every string setter trims its input, and the attributes make each property
' persist as an attribute in the markup.
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Web

Namespace Web.UI.pinToolbar


	Public MustInherit Class ListItemObject

		Private m_sId As String = ""
		Private m_sTag As String = ""
		Private m_bEnabled As Boolean = True
		''' <summary>
		''' Starts each item with an id of "li" followed by a non-negative random number, so an item
		''' has an id before one is set.
		''' </summary>
		Sub New()
			Dim r As New Random()
			m_sId = "li" & r.Next()

		End Sub

		<Bindable(False), _
		PersistenceMode(PersistenceMode.Attribute), _
		Category("Behavior"), _
		DefaultValue(True), _
		Description("Defines if button is enabled.")> _
		Public Property Enabled() As Boolean
			Get
				Return m_bEnabled
			End Get
			Set(ByVal Value As Boolean)
				m_bEnabled = Value
			End Set
		End Property

		<Bindable(False), _
		Description("Defines button tag"), _
		Category("Default"), _
		DefaultValue(""), _
		PersistenceMode(PersistenceMode.Attribute)> _
		Public Property Id() As String
			Get
				Return m_sId
			End Get
			Set(ByVal Value As String)
				' VB's Trim turns Nothing into an empty string, so assigning Nothing stores ""
				' here, as in the other string setters.
				m_sId = Trim(Value)
			End Set
		End Property
		<Bindable(False), _
	Description("Defines button tag"), _
	Category("Default"), _
	DefaultValue(""), _
	PersistenceMode(PersistenceMode.Attribute)> _
		Public Property Tag() As String
			Get
				Return m_sTag
			End Get
			Set(ByVal Value As String)
				m_sTag = Trim(Value)
			End Set
		End Property

	End Class

	''' <summary>
	''' ExpandableObjectConverter lets the property grid unfold an item to edit its properties in
	''' place.
	''' </summary>
	<TypeConverter(GetType(ExpandableObjectConverter))> _
	Public Class ListItem
		Inherits ListItemObject

		Private m_sText As String = ""
		Private m_sValue As String = ""
		Private m_sTag1 As String = ""
		Private m_sTag2 As String = ""
		Private m_sImage As String = ""
		Private m_sTooltip As String = ""
		Private m_bSelected As Boolean = False

		''' <summary>
		''' Replaces the base's generated id with the value ToolbarObject.RandomId returns for the
		''' prefix "lst".
		''' </summary>
		Sub New()
			Id = ToolbarObject.RandomId("lst")
		End Sub

        ''' <summary>
        ''' The fixed text is the label the designer shows for every item, whatever its contents.
        ''' </summary>
        Public Overloads Overrides Function ToString() As String
            Return "ListItem"
        End Function

        <Bindable(False), _
         PersistenceMode(PersistenceMode.Attribute), _
         Category("Appearance"), _
         Description("Defines url of item image"), _
         DefaultValue("")> _
          Public Property ImageUrl() As String
            Get
                Return m_sImage
            End Get
            Set(ByVal Value As String)
                m_sImage = Trim(Value)
            End Set
        End Property

		<Bindable(False), _
		PersistenceMode(PersistenceMode.Attribute), _
		Category("Behavior"), _
		DefaultValue(""), _
		Description("Determines if item is selected.")> _
		Public Property Selected() As Boolean
			Get
				Return m_bSelected
			End Get
			Set(ByVal Value As Boolean)
				m_bSelected = Value
			End Set
		End Property

		<Bindable(False), _
		PersistenceMode(PersistenceMode.Attribute), _
		Category("Appearance"), _
		DefaultValue(""), _
		Description("Defines item text")> _
		Public Property Text() As String
			Get
				Return m_sText
			End Get
			Set(ByVal Value As String)
				m_sText = Trim(Value)
				' Double quotes become single quotes, so 'Say "hi"' is stored as "Say 'hi'" and
				' the stored text never holds a double quote.
				m_sText = m_sText.Replace("""", "'")
			End Set
		End Property

		<Bindable(False), _
		PersistenceMode(PersistenceMode.Attribute), _
		Category("Appearance"), _
		DefaultValue(""), _
		Description("Defines item tooltip")> _
		Public Property ToolTip() As String
			Get
				Return m_sTooltip
			End Get
			Set(ByVal Value As String)
				m_sTooltip = Trim(Value)
			End Set
		End Property


		<Bindable(False), _
		PersistenceMode(PersistenceMode.Attribute), _
		Category("Appearance"), _
		DefaultValue(""), _
		Description("Defines item value")> _
		Public Property Value() As String
			Get
				Return m_sValue
			End Get
			Set(ByVal Value As String)
				m_sValue = Trim(Value)
			End Set
		End Property

	End Class

	''' <summary>
	''' A Distance carries no text of its own, only a width and whether the background is used,
	''' which is True unless set.
	''' </summary>
	<TypeConverter(GetType(ExpandableObjectConverter))> _
	Public Class Distance
		Inherits ToolbarObject


		Private m_sWidth As String = ""
		Private m_bUseBackground As Boolean = True

        Public Overloads Overrides Function ToString() As String
            Return "Distance"
        End Function

        <Bindable(False), _
         PersistenceMode(PersistenceMode.Attribute), _
         Category("Appearance"), _
         DefaultValue(""), _
         Description("Defines button text")> _
          Public Property UseBackground() As Boolean
            Get
                Return m_bUseBackground
            End Get
            Set(ByVal Value As Boolean)
                m_bUseBackground = Value
            End Set
        End Property

		''' <summary>
		''' Width is kept as trimmed text, with no check on its form or units.
		''' </summary>
		<Bindable(False), _
		PersistenceMode(PersistenceMode.Attribute), _
		Category("Appearance"), _
		DefaultValue(""), _
		Description("Defines button text")> _
		Public Property Width() As String
			Get
				Return m_sWidth
			End Get
			Set(ByVal Value As String)
				m_sWidth = Trim(Value)
			End Set
		End Property

	End Class


End Namespace

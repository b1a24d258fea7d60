' Defines toolbar button items for an ASP.NET toolbar. Button carries text, an image URL and an
' action string, and CheckButton adds a group name and a selected state. Each constructor assigns
' an Id from RandomId with a type prefix, and the string setters trim their input so that stored
' values carry no surrounding whitespace. The designer attributes let the property grid expand the
' items, and they persist each property as a markup attribute.
Namespace Web.UI.pinToolbar
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class Button
        Inherits ToolbarObject
        Public Sub New()
            Me.Id = RandomId("btn")
        End Sub

        Private m_sText As String = ""
        <System.ComponentModel.Bindable(False), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("Defines button text"), System.ComponentModel.DefaultValue(""), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute)> _
        Public Property Text() As String
            Get
                Return m_sText
            End Get
            Set(ByVal value As String)
                ' Trim turns Nothing into an empty string; double quotes are then replaced with
                ' single quotes, so  Say "hi"  is stored as Say 'hi'.
                m_sText = Trim(value)
                m_sText = m_sText.Replace("""", "'")
            End Set
        End Property

        Private m_sImage As String = ""
        <System.ComponentModel.Bindable(False), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("Defines url of button image"), System.ComponentModel.DefaultValue(""), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute)> _
        Public Property ImageUrl() As String
            Get
                Return m_sImage
            End Get
            Set(ByVal value As String)
                ' Trimmed the same way as Text, but quotes are left unchanged.
                m_sImage = Trim(value)
            End Set
        End Property

        Private m_sAction As String = ""
        <System.ComponentModel.Bindable(False), System.ComponentModel.Description("Client(Javascript) function that is called after pressing the button."), System.ComponentModel.DefaultValue(""), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute), System.ComponentModel.Category("Action")> _
        Public Property [Action]() As String
            Get
                Return m_sAction
            End Get
            Set(ByVal value As String)
                m_sAction = Trim(value)
            End Set
        End Property

        ''' <summary>
        ''' Returns a fixed type name regardless of Text or Id.
        ''' </summary>
        Public Overrides Function ToString() As String
            ToString = "Button"
        End Function
    End Class

    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class CheckButton
        Inherits Button

        ''' <summary>
        ''' The base Button constructor runs first and sets an Id with the "btn" prefix; this
        ''' constructor replaces it with one that uses "chk".
        ''' </summary>
        Public Sub New()
            Me.Id = RandomId("chk")
        End Sub

        Private m_sGroup As String = ""
        <System.ComponentModel.Bindable(False), System.ComponentModel.Category("Behavior"), System.ComponentModel.Description("Defines the group of the button."), System.ComponentModel.DefaultValue(""), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute)> _
        Public Property Group() As String
            Get
                Return m_sGroup
            End Get
            Set(ByVal value As String)
                m_sGroup = Trim(value)
            End Set
        End Property

        Private m_bSelected As Boolean = False
        <System.ComponentModel.Bindable(False), System.ComponentModel.Category("Behavior"), System.ComponentModel.Description("Defines if button is selected."), System.ComponentModel.DefaultValue(False), System.Web.UI.PersistenceMode(System.Web.UI.PersistenceMode.Attribute)> _
        Public Property Selected() As Boolean
            Get
                Return m_bSelected
            End Get
            Set(ByVal value As Boolean)
                ' Stored as given; nothing in this class looks at Group or clears other buttons
                ' when this value changes.
                m_bSelected = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            ToString = "CheckButton"
        End Function
    End Class
End Namespace

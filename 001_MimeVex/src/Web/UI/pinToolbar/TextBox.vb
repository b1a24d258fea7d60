' Describes a text box item for a toolbar, holding the settings a page author writes as markup
' attributes. Each setter normalizes its input as it stores it, starting by trimming whitespace.
' The expandable converter lets the designer's property grid show the item as nested, editable
' sub-properties.
Imports System.Web.UI
Imports System.ComponentModel

Namespace Web.UI.pinToolbar
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class TextBox
  Inherits ToolbarObject

    ''' <summary>
    ''' Each instance gets its Id from RandomId with the txt prefix when it is constructed.
    ''' </summary>
    Public Sub New()
        Me.Id = RandomId("txt")
    End Sub

    Public Overrides Function ToString() As String
        Return "TextBox"
    End Function


    ''' <summary>
    ''' Defaults are enabled, single-line and a maximum length of 100, with empty action, text and
    ''' width.
    ''' </summary>
    Private m_bEnabled As Boolean = True
    Private m_enTextMode As enTextMode = enTextMode.SingleLine
    Private m_iMaxLength As Integer = 100
    Private m_sAction As String = ""
    Private m_sText As String = ""
    Private m_sWidth As String = ""

    <Description("Client(Javascript) function that is called after pressing the button."), DefaultValue(""), Category("Action"), Bindable(False), _
    PersistenceMode(PersistenceMode.Attribute)> _
    Public Property Action() As String
        Get
            Return m_sAction
        End Get
        Set(ByVal value As String)
            ' Whitespace around the client function name is removed before it is stored.
            m_sAction = Trim(value)

        End Set
    End Property
   


    <Description("Defines button text"), DefaultValue(""), Category("Appearance"), Bindable(False), _
PersistenceMode(PersistenceMode.Attribute)> _
    Public Property MaxLength() As Integer
        Get
            Return m_iMaxLength
        End Get
        Set(ByVal value As Integer)
            ' The number passes through Trim as text and is converted back, so 42 is stored as 42.
            m_iMaxLength = CType(Trim(value), Integer)
        End Set
    End Property

    <Description("Defines button text"), DefaultValue(""), Category("Appearance"), Bindable(False), _
   PersistenceMode(PersistenceMode.Attribute)> _
    Public Property Text() As String
        Get
            Return m_sText
        End Get
        Set(ByVal value As String)
            ' After trimming, double quotes become single quotes, so a value of Say "Hi" is stored
            ' as Say 'Hi'.
            m_sText = Trim(value)
            m_sText = m_sText.Replace(Chr(34), "'")
        End Set
    End Property
    <Description("Defines button tooltip"), DefaultValue(""), Category("Behavior"), Bindable(False), _
   PersistenceMode(PersistenceMode.Attribute)> _
    Public Property TextMode() As enTextMode
        Get
            Return m_enTextMode
        End Get
        Set(ByVal value As enTextMode)
            m_enTextMode = CType(Trim(value), enTextMode)
        End Set
    End Property


    <Description("Defines button text"), DefaultValue(""), Category("Appearance"), Bindable(False), _
PersistenceMode(PersistenceMode.Attribute)> _
Public Property Width() As String
        Get
            Return m_sWidth
        End Get
        Set(ByVal value As String)
            ' Width is kept as a trimmed string, and no unit is added or parsed here.
            m_sWidth = Trim(value)
        End Set
    End Property

    ''' <summary>
    ''' Password is the only alternative to the SingleLine default.
    ''' </summary>
    Public Enum enTextMode
        SingleLine = 0
        Password = 1
    End Enum

End Class
End Namespace

Imports System.ComponentModel
Imports System.Web.UI
Imports Microsoft.VisualBasic

Namespace Web.UI.pinToolbar
  ' *************************************************************************************
  ' **                                                                                 **
  ' **  define here here the common properties of the toolbar                          **
  ' **  controls. theses attributes inherit this class.                                **
  ' **                                                                                 **
  ' *************************************************************************************
  Public MustInherit Class ToolbarObject

    ''' <summary>
    ''' Holds a Boolean inside an Object, and the getter converts it back with CBool.
    ''' </summary>
    Private m_bCausesValidation As Object
    Private m_bEnabled As Boolean
    Private m_bPostback As Boolean
    Private m_bVisible As Boolean
    Private m_sId As String
    Private m_sTag As String
    Private m_sTooltip As String
    ''' <summary>
    ''' Random must not be used from several threads at once, so RandomId locks on this instance.
    ''' </summary>
    Private Shared ReadOnly s_idRandom As New Random

    ''' <summary>
    ''' The prefix followed by a non-negative number from one generator shared by every toolbar
    ''' item, so items made in the same instant still get distinct Ids.
    ''' </summary>
    Friend Shared Function RandomId(ByVal prefix As String) As String
      SyncLock s_idRandom
        Return prefix & s_idRandom.Next
      End SyncLock
    End Function

    ''' <summary>
    ''' New items start enabled and visible, with no postback, no validation, and empty Id, tag and
    ''' tooltip.
    ''' </summary>
    Sub New()
      m_sId = ""
      m_sTooltip = ""
      m_sTag = ""
      m_bEnabled = True
      m_bVisible = True
      m_bPostback = False
      m_bCausesValidation = False
    End Sub

    <Bindable(False), Category("Behavior"), Description("Defines AutoPostback for object action."), DefaultValue(False)> _
      Public Property AutoPostBack() As Boolean
      Get
        AutoPostBack = m_bPostback
      End Get
      Set(ByVal Value As Boolean)
        m_bPostback = Value
        If Value AndAlso (Me.GetType() Is GetType(Button) Or _
                         Me.GetType() Is GetType(ColorButton) Or _
                         Me.GetType() Is GetType(MenuButton) Or _
                         Me.GetType() Is GetType(TextBox) Or _
                         Me.GetType() Is GetType(DropDownList) Or _
                         Me.GetType() Is GetType(CheckButton)) Then
          If (Id = "") = False Then Exit Property
        End If
      End Set
    End Property

    <Bindable(False), PersistenceMode(PersistenceMode.Attribute), Category("Behavior"), Description("Defines if the object causes a validation."), DefaultValue(False)> _
    Public Property CausesValidation() As Boolean
      Get
        CausesValidation = CBool(m_bCausesValidation)
      End Get
      Set(ByVal Value As Boolean)
        m_bCausesValidation = Value
      End Set
    End Property

    <Bindable(False), PersistenceMode(PersistenceMode.Attribute), Category("Behavior"), Description("Defines if object is enabled."), DefaultValue(True)> _
      Public Property Enabled() As Boolean
      Get
        Enabled = m_bEnabled
      End Get
      Set(ByVal Value As Boolean)
        m_bEnabled = Value
      End Set
    End Property

    <Bindable(False), Category("Default"), PersistenceMode(PersistenceMode.Attribute), Description("Unique control ID. The syntax is like any other control id. Required if AutoPostBack is true."), DefaultValue("")> _
    Public Property Id() As String
      Get
        Id = m_sId
      End Get
      Set(ByVal Value As String)
        ' An empty value is ignored and keeps the old Id. A whitespace-only value is trimmed to ""
        ' and stored, so "  " clears the Id.
        If Not (Value = "") Then
          Value = Trim(Value)
          If Value <> "" AndAlso Char.IsDigit(Value.Chars(0)) Then
            ' An Id such as "1btn" is rejected with a message box, and the old Id stays.
            MsgBox("ID must not start with a digit !", MsgBoxStyle.Critical)
          Else
            m_sId = Value
          End If
        End If
      End Set
    End Property

    <Bindable(False), Category("Default"), PersistenceMode(PersistenceMode.Attribute), Description("Defines object tag."), DefaultValue("")> _
      Public Property Tag() As String
      Get
        Tag = m_sTag
      End Get
      Set(ByVal Value As String)
        ' Trim from Microsoft.VisualBasic turns Nothing into an empty string, so the tag is never
        ' Nothing after being set. ToolTip follows the same rule.
        m_sTag = Trim(Value)
      End Set
    End Property

    <Bindable(False), Category("Appearance"), PersistenceMode(PersistenceMode.Attribute), Description("Defines button tooltip."), DefaultValue("")> _
      Public Property ToolTip() As String
      Get
        ToolTip = m_sTooltip
      End Get
      Set(ByVal Value As String)
        m_sTooltip = Trim(Value)
      End Set
    End Property

    <Bindable(False), Category("Behavior"), PersistenceMode(PersistenceMode.Attribute), Description("Defines if object is visible."), DefaultValue(True)> _
      Public Property Visible() As Boolean
      Get
        Visible = m_bVisible
      End Get
      Set(ByVal Value As Boolean)
        m_bVisible = Value
      End Set
    End Property
  End Class
End Namespace

Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI.pinToolbar
    ''' <summary>
    ''' One toolbar (a row) of a pinToolbar: its items, the default client action, height and
    ''' border.
    ''' </summary>
    <ParseChildren(True, "Items"), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class Toolbar
        Inherits ToolbarItem

        ''' <summary>
        ''' Like the other string fields, starts as "" to match its DefaultValue, so an unchanged
        ''' value is not written to markup.
        ''' </summary>
        Private m_sAction As String = ""
        Private m_sHeight As String = ""
        Private m_bBorder As Boolean = False
        ''' <summary>
        ''' Created once per toolbar and exposed read-only; ParseChildren(True, "Items") puts child
        ''' markup items here.
        ''' </summary>
        Private m_objItems As New ToolbarObjectCollection

        <Bindable(False), Category("Action"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Client(Javascript) function called for items that name none.")> _
        Public Property [Action]() As String
            Get
                Return m_sAction
            End Get
            Set(ByVal Value As String)
                ' VB Trim turns Nothing into "", so Action never holds Nothing or surrounding
                ' spaces.
                m_sAction = Trim(Value)
            End Set
        End Property

        <Bindable(False), Category("Appearance"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Height of the toolbar in pixels.")> _
        Public Property Height() As String
            Get
                Return m_sHeight
            End Get
            Set(ByVal Value As String)
                ' Kept as trimmed text; no number or unit is checked.
                m_sHeight = Trim(Value)
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue(False) matches the field's initial value, so only a True border is
        ''' persisted.
        ''' </summary>
        <Bindable(False), Category("Appearance"), DefaultValue(False), PersistenceMode(PersistenceMode.Attribute), Description("Draws a border around the toolbar.")> _
        Public Property Border() As Boolean
            Get
                Return m_bBorder
            End Get
            Set(ByVal Value As Boolean)
                m_bBorder = Value
            End Set
        End Property

        ''' <summary>
        ''' InnerDefaultProperty together with Content serialization makes the designer write the
        ''' items as inner markup rather than as an attribute.
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerDefaultProperty), NotifyParentProperty(True), MergableProperty(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Items() As ToolbarObjectCollection
            Get
                Return m_objItems
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The items of a toolbar.
    ''' </summary>
    <Editor(GetType(ToolbarObjectCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Class ToolbarObjectCollection
        Inherits CollectionBase

        ''' <summary>
        ''' Returns the new item's zero-based index from the underlying list.
        ''' </summary>
        Public Function Add(ByVal value As ToolbarObject) As Integer
            Return List.Add(value)
        End Function

        Default Public Property Item(ByVal index As Integer) As ToolbarObject
            Get
                ' An index outside 0 to Count - 1 raises ArgumentOutOfRangeException from
                ' CollectionBase.
                Return DirectCast(List(index), ToolbarObject)
            End Get
            Set(ByVal value As ToolbarObject)
                ' Replaces the item at an existing index; it cannot append.
                List(index) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A button that picks a colour; the colour comes back on postback.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class ColorButton
        Inherits Button

        Private m_sImage2 As String = ""
        Private m_sTooltip2 As String = ""
        Private m_sColor As String = ""

        Public Sub New()
            ' Runs after the base constructors, so this "col" id replaces any Id they set.
            Me.Id = RandomId("col")
        End Sub

        <Bindable(False), Category("Appearance"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Url of the image of the colour list part.")> _
        Public Property ImageUrl2() As String
            Get
                Return m_sImage2
            End Get
            Set(ByVal Value As String)
                m_sImage2 = Trim(Value)
            End Set
        End Property

        <Bindable(False), Category("Appearance"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Tooltip of the colour list part.")> _
        Public Property Tooltip2() As String
            Get
                Return m_sTooltip2
            End Get
            Set(ByVal Value As String)
                m_sTooltip2 = Trim(Value)
            End Set
        End Property

        <Bindable(False), Category("Appearance"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Selected colour, as #rrggbb.")> _
        Public Property Color() As String
            Get
                Return m_sColor
            End Get
            Set(ByVal Value As String)
                ' Stored as trimmed text with no format check on the colour value.
                m_sColor = Trim(Value)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return "ColorButton"
        End Function
    End Class

    ''' <summary>
    ''' A button that opens a popup page; the value the popup returns comes back on postback.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class PopupButton
        Inherits Button

        Private m_sPopupUrl As String = ""
        Private m_sPopupWidth As String = ""
        Private m_sPopupHeight As String = ""
        Private m_sValue As String = ""

        Public Sub New()
            ' Runs after the base constructors, so this "pop" id replaces any Id they set.
            Me.Id = RandomId("pop")
        End Sub

        <Bindable(False), Category("Behavior"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Url of the popup page.")> _
        Public Property PopupUrl() As String
            Get
                Return m_sPopupUrl
            End Get
            Set(ByVal Value As String)
                m_sPopupUrl = Trim(Value)
            End Set
        End Property

        <Bindable(False), Category("Appearance"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Width of the popup.")> _
        Public Property PopupWidth() As String
            Get
                Return m_sPopupWidth
            End Get
            Set(ByVal Value As String)
                m_sPopupWidth = Trim(Value)
            End Set
        End Property

        <Bindable(False), Category("Appearance"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Height of the popup.")> _
        Public Property PopupHeight() As String
            Get
                Return m_sPopupHeight
            End Get
            Set(ByVal Value As String)
                m_sPopupHeight = Trim(Value)
            End Set
        End Property

        <Bindable(False), Category("Behavior"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Value returned by the popup.")> _
        Public Property Value() As String
            Get
                Return m_sValue
            End Get
            Set(ByVal Value As String)
                ' Unlike the other setters here, the value is stored as given: it is not trimmed,
                ' and Nothing is kept as Nothing.
                m_sValue = Value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return "PopupButton"
        End Function
    End Class

    ''' <summary>
    ''' A text in the toolbar.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class Label
        Inherits ToolbarObject

        Private m_sText As String = ""

        <Bindable(False), Category("Appearance"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Defines label text")> _
        Public Property Text() As String
            Get
                Return m_sText
            End Get
            Set(ByVal Value As String)
                ' Trim turns Nothing into "" before Replace runs. For example, ` a "b" ` is stored
                ' as `a 'b'`.
                m_sText = Trim(Value).Replace("""", "'")
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return "Label"
        End Function
    End Class

    ''' <summary>
    ''' A separator line between items.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class Separator
        Inherits ToolbarObject

        Private m_sImage As String = ""

        <Bindable(False), Category("Appearance"), DefaultValue(""), PersistenceMode(PersistenceMode.Attribute), Description("Url of the separator image.")> _
        Public Property ImageUrl() As String
            Get
                Return m_sImage
            End Get
            Set(ByVal Value As String)
                ' Trimmed like the other URL properties; the text is not validated as a URL.
                m_sImage = Trim(Value)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return "Separator"
        End Function
    End Class

    ''' <summary>
    ''' Designer of pinToolbar: shows what the control renders.
    ''' </summary>
    Public Class pinToolbarDesign
        Inherits System.Web.UI.Design.ControlDesigner
    End Class

    ''' <summary>
    ''' Collection editor for the list items of menu buttons and drop-down lists.
    ''' </summary>
    Public Class ListItemCollectionEditor
        Inherits System.ComponentModel.Design.CollectionEditor

        Public Sub New(ByVal t As Type)
            MyBase.New(t)
        End Sub

        ''' <summary>
        ''' The editor's Add button creates ListItem instances, whatever the collection's declared
        ''' element type.
        ''' </summary>
        Protected Overrides Function CreateCollectionItemType() As Type
            Return GetType(ListItem)
        End Function
    End Class
End Namespace

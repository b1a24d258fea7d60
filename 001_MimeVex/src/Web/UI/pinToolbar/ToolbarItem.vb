' Defines toolbar items: a base class carrying a trimmed Tag, and a menu button that holds a list
' of sub-items parsed from its inner markup. MenuButton also stores an arrow image URL, a popup
' width, a second tooltip and an update flag. Its string setters trim their input, and every value
' is kept in a plain field rather than in ViewState. GetSelectedItem scans the sub-items for the
' first one marked selected.
Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI.pinToolbar

#Region "Toolbar Item"

    ''' <summary>
    ''' Base item class.
    ''' </summary>
    Public MustInherit Class ToolbarItem
        ''' <summary>
        ''' A plain field, so it holds only what markup or code assigns during the current request.
        ''' </summary>
        Private m_sTag As String = ""

        <PersistenceMode(PersistenceMode.Attribute), Bindable(False), DefaultValue(""), DescriptionAttribute("Defines the identifier."), CategoryAttribute("Default")> _
            Public Property Tag() As String
            Get
                Return m_sTag
            End Get
            Set(ByVal Value As String)
                ' Trim turns Nothing into an empty string, so Tag never returns Nothing.
                m_sTag = Trim(Value)
            End Set
        End Property


        Public Overrides Function ToString() As String
            ' Returns a fixed string whatever the Tag holds.
            Return "Toolbar"
        End Function

    End Class


#End Region


#Region "Menu Button Item"

    ''' <summary>
    ''' Menu button item.
    ''' </summary>
    <ParseChildren(True, "Items"), TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class MenuButton
        Inherits Button
        ''' <summary>
        ''' Defaults to True, so text and icon updates stay on unless markup turns them off.
        ''' </summary>
        Private m_bUpdate As Boolean = True
        ''' <summary>
        ''' Created once per instance; Items always returns this same collection, which the markup
        ''' parser fills with the child elements.
        ''' </summary>
        Private m_objItems As New ListItemCollection
        Private m_sImage2 As String = ""
        Private m_sPopupWidth As String = ""
        Private m_sTooltip2 As String = ""


        ''' <summary>
        ''' Get selected menu button item.
        ''' </summary>
        Public Function GetSelectedItem() As ListItem
            ' Any exception during the scan is swallowed, and the method then returns Nothing,
            ' just as it does when no item is selected.
            Try
                Dim itm As ListItem
                For Each itm In Items
                    ' Returns the first selected item in list order, so later selected items are
                    ' ignored.
                    If itm.Selected = True Then Return itm
                Next
            Catch
            End Try
            Return Nothing
        End Function


        Public Overrides Function ToString() As String
            Return "MenuButton"
        End Function

        <DefaultValue(""), Description("Defines url of button arrow image"), Bindable(False), Category("Appearance"), PersistenceMode(PersistenceMode.Attribute)> _
    Public Property ImageUrl2() As String
            Get
                Return m_sImage2
            End Get
            Set(ByVal Value As String)
                m_sImage2 = Trim(Value)
            End Set
        End Property

        ''' <summary>
        ''' Subitems list.
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerDefaultProperty), NotifyParentProperty(True), MergableProperty(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
            Public ReadOnly Property Items() As ListItemCollection
            Get
                Return m_objItems
            End Get
        End Property

        <DescriptionAttribute("Width of popup window in pixel"), CategoryAttribute("Appearance"), PersistenceMode(PersistenceMode.Attribute), Bindable(False), DefaultValue("")> _
            Public Property PopupWidth() As String
            Get
                Return m_sPopupWidth
            End Get
            Set(ByVal Value As String)
                m_sPopupWidth = Trim(Value)
            End Set
        End Property


        <DescriptionAttribute("Tooltip for arrow button."), CategoryAttribute("Appearance"), PersistenceMode(PersistenceMode.Attribute), Bindable(False), DefaultValue("")> _
            Public Property Tooltip2() As String
            Get
                Return m_sTooltip2
            End Get
            Set(ByVal Value As String)
                m_sTooltip2 = Trim(Value)
            End Set
        End Property

        <Bindable(False), Description("Defines if text and icon are changed after item select."), PersistenceMode(PersistenceMode.Attribute), DefaultValue(""), Category("Behavior")> _
            Public Property Update() As Boolean
            Get
                Return m_bUpdate
            End Get
            Set(ByVal Value As Boolean)
                m_bUpdate = Value
            End Set
        End Property



        Public Sub New()
            ' Every new instance gets "mnu" plus a non-negative integer from a shared Random, e.g.
            ' "mnu1804289383".
            Id = RandomId("mnu")
        End Sub
    End Class

#End Region
End Namespace

' A toolbar drop-down object whose list entries are declared as inner markup and parsed into its
' Items collection. Attribute settings cover a client action, the width, the popup size and which
' part of an item to display. Each new instance gets an id from RandomId with the prefix cmb.
' String settings are trimmed on assignment, and GetSelectedItem scans Items for the first entry
' marked selected.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel


Namespace Web.UI.pinToolbar
    <ParseChildren(True, "Items")> _
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class DropDownList : Inherits ToolbarObject
        Public Enum enDisplayValue
            Text
            Value
            Tag
            [Nothing]
        End Enum

        ''' <summary>
        ''' Defaults to Text, the first member of enDisplayValue, until it is set.
        ''' </summary>
        Private m_enDisplayValue As enDisplayValue
        ''' <summary>
        ''' Created once with the object and never replaced, so markup parsing and callers add
        ''' entries to this same collection.
        ''' </summary>
        Private m_objItems As New ListItemCollection
        Private m_sAction As String = ""
        Private m_sWidth As String = ""
        Private m_sPopupWidth As String = ""
        Private m_sPopupHeight As String = ""

        Public Sub New()
            Me.Id = RandomId("cmb")
        End Sub
        ''' <summary>
        ''' Returns the first item whose Selected flag is set, so when several are selected the
        ''' earliest one wins. Nothing comes back when no item is selected, when Items is empty, or
        ''' when the loop throws, because the exception is swallowed.
        ''' </summary>
        Public Function GetSelectedItem() As ListItem
            Try
                For Each objItem As ListItem In Me.Items
                    If objItem.Selected Then
                        Return objItem
                    End If
                Next
            Catch
            End Try
            Return Nothing
        End Function


        Public Overrides Function ToString() As String
            Return "DropDownList"
        End Function


        <Category("Action"), Description("Client(Javascript) function that is called after pressing the button."), DefaultValue("")> _
         <PersistenceMode(PersistenceMode.Attribute), Bindable(False)> _
        Public Property Action() As String
            Get
                Return Me.m_sAction
            End Get
            Set(ByVal Value As String)
                ' The Visual Basic Trim also turns Nothing into an empty string, so this and the
                ' other trimmed settings never store Nothing.
                Me.m_sAction = Trim(Value)
            End Set
        End Property

        <Category("Appearance"), Description("Height of popup window in pixel"), DefaultValue("")> _
        <PersistenceMode(PersistenceMode.Attribute), Bindable(False)> _
        Public Property DisplayValue() As enDisplayValue
            Get
                Return Me.m_enDisplayValue
            End Get
            Set(ByVal Value As enDisplayValue)
                Me.m_enDisplayValue = Value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(""), Description("Width of object in Pixel")> _
        <PersistenceMode(PersistenceMode.Attribute), Bindable(False)> _
        Public Property Width() As String
            Get
                Return Me.m_sWidth
            End Get
            Set(ByVal Value As String)
                Me.m_sWidth = Trim(Value)
            End Set
        End Property

        <Category("Appearance"), Description("Width of popup window in pixel"), DefaultValue("")> _
        <PersistenceMode(PersistenceMode.Attribute), Bindable(False)> _
        Public Property PopupWidth() As String
            Get
                Return Me.m_sPopupWidth
            End Get
            Set(ByVal Value As String)
                Me.m_sPopupWidth = Trim(Value)
            End Set
        End Property

        <Category("Appearance"), Description("Height of popup window in pixel"), DefaultValue("")> _
        <PersistenceMode(PersistenceMode.Attribute), Bindable(False)> _
        Public Property PopupHeight() As String
            Get
                Return Me.m_sPopupHeight
            End Get
            Set(ByVal Value As String)
                Me.m_sPopupHeight = Trim(Value)
            End Set
        End Property

        ''' <summary>
        ''' Persisted as the tag's inner default content, matching the ParseChildren setting on the
        ''' class, so list items written between the tags land here without an Items wrapper
        ''' element.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), MergableProperty(False)> _
        <PersistenceMode(PersistenceMode.InnerDefaultProperty)> _
        <NotifyParentProperty(True)> _
        Public ReadOnly Property Items() As ListItemCollection
            Get
                Return Me.m_objItems
            End Get
        End Property
    End Class
End Namespace

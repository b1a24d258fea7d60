' Describes one grid column as an XML-backed serializer item: each property getter and setter
' reads or writes a named attribute on the underlying element through GetAttribute and
' SetAttribute, so the column keeps no field values of its own beyond the attribute-name strings.
' The Boolean, integer and sort-direction getters call SetDefaultValue with a fallback before
' reading. The Editor property stores an editor as a child element, found by the tag name
' registered for the Editor type. NumberColumn adds number-formatting attributes, and both classes
' can be built fresh from a registered profile or wrapped around an existing XmlNode.
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Xml
Imports MimeVex.Web.UI.XGrid.Components.HTMLEditor
Imports MimeVex.Web.UI.XGrid.Foundation
Imports MimeVex.Web.UI.XGrid.Testing

Namespace Web.UI.XGrid.Components.Grid

    ''' <summary>
    ''' ParseChildren(True) makes ASP.NET treat markup nested inside a column tag as property values
    ''' rather than child controls, which is how the inner-property Editor is filled from markup.
    ''' The class is MustInherit, so only subclasses such as NumberColumn are created.
    ''' </summary>
    <ParseChildren(True)> _
    Public MustInherit Class [Column]
        Inherits CollectionSerializerItem

        ''' <summary>
        ''' Attribute names shared by the properties below, hidden from IntelliSense and the
        ''' property grid. Changing a string changes which XML attribute is read, so markup written
        ''' under the old name would no longer be found.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Private Shared ReadOnly _LABEL As String = "label"
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Private Shared ReadOnly _WIDTH As String = "width"
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Private Shared ReadOnly _EDITABLE As String = "editable"

        ''' <summary>
        ''' Calls the base constructor with no node or factory. The other two constructors pass the
        ''' GridFactory instance, with an existing node in one case and a serializer profile for a
        ''' new element in the other.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Protected Sub New(ByVal Node As XmlNode)
            MyBase.New(Node, GridFactory.GetInstance())
        End Sub
        Protected Sub New(ByVal Profile As SerializerProfile)
            MyBase.New(GridFactory.GetInstance(), Profile)
        End Sub

        ''' <summary>
        ''' Overridden to display the Column Label in the Properties Pane. 
        ''' </summary>
        Public Overrides Function ToString() As String
            ' VB string comparison treats Nothing as equal to "", so an unset label takes the Else
            ' branch. With Label "Price" the result is "Price " followed by the base text.
            If Me.Label <> "" Then
                Return Me.Label & " " & MyBase.ToString
            Else
                Return MyBase.ToString
            End If
        End Function

        <Description("Specifies the alignment of the text in a Column.")> _
        Public Property Align() As String
            Get
                Return Me.GetAttribute("align")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("align", Value)
            End Set
        End Property
        <Description("Specifies the CSS Class name for the column. This can be used to set properties on the colum such as text alignment and colors. Specifies the CSS Class name for the column. This can be used to set properties on the colum such as text alignment and colors.")> _
        Public Property CssClassName() As String
            Get
                Return Me.GetAttribute("classname")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("classname", Value)
            End Set
        End Property
        <Description("Specifies the name of the xml field to bind to.")> _
        Public Property DataField() As String
            Get
                ' The attribute name differs from the property name. The same holds for
                ' CssClassName ("classname") and DefaultValue ("initial"), so renaming a property
                ' does not change the stored markup.
                Return Me.GetAttribute("xdatafld")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("xdatafld", Value)
            End Set
        End Property
        <Description("Specifies the initial value of the cell. This property is used when new rows are created in the Grid. Specifies the initial value of the cell. This property is used when new rows are created in the Grid.")> _
        Public Property DefaultValue() As String
            Get
                Return Me.GetAttribute("initial")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("initial", Value)
            End Set
        End Property
        <Description("Specifies whether the Cells in the given Column are editable. Setting this property to true prevents users from modifying cells in this column. Specifies whether the Cells in the given Column are editable. Setting this property to true prevents users from modifying cells in this column.")> _
        Public Property Editable() As Boolean
            Get
                ' SetDefaultValue supplies True for the editable attribute on every read before
                ' GetBoolAttribute reads it, so a column whose XML never set it reports True.
                SetDefaultValue(_EDITABLE, True)
                Return Me.GetBoolAttribute(_EDITABLE)
            End Get
            Set(ByVal Value As Boolean)
                Me.SetAttribute(_EDITABLE, Value)
            End Set
        End Property
        <Category("Appearance"), _
        PersistenceMode(PersistenceMode.InnerProperty), _
        TypeConverter(GetType(EditorTypeConverter)), _
        NotifyParentProperty(True), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Editor() As Editor
            Get
                ' The tag name comes from the GridRegistry entry for the Editor type. DirectCast
                ' throws InvalidCastException if the child under that tag is not an Editor, while
                ' a Nothing result passes through as Nothing.
                Return DirectCast(Me.GetAbstractSerializerChild(GridRegistry.Registrants(GetType(Editor)).TagName), Editor)
            End Get
            Set(ByVal value As Editor)
                ' Existing editor children under the same tag are deleted before the new value is
                ' attached, so repeated sets replace the editor rather than adding more.
                Me.DeleteAbstractSerializerChildren(GridRegistry.Registrants(GetType(Editor)).TagName)
                Me.AttachChild(value)
            End Set
        End Property
        <Description("Specifies the column label. This attribute defines the label that will appear in the header at the top of the column. Changing this property will have no effect after the Grid has been initialized. "), _
        Test("value"), _
        DefaultValue(""), _
        RefreshProperties(RefreshProperties.Repaint), _
        NotifyParentProperty(True)> _
        Public Property Label() As String
            Get
                ' The getter supplies no default. The DefaultValue("") attribute only tells the
                ' designer which value counts as unchanged.
                Return Me.GetAttribute(_LABEL)
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute(_LABEL, Value)
            End Set
        End Property
        <Description("The client-side function that is called after the user edits a cell.")> _
        Public Property OnAfterCellEditEvent() As String
            Get
                ' Each On...Event property stores the text of a client-side function as a plain
                ' attribute. Nothing here checks that the text names an existing function.
                Return Me.GetAttribute("onaftercelleditevent")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("onaftercelleditevent", Value)
            End Set
        End Property
        <Description("The client-side event that is called after a column is sorted by the user clicking on a column header or through the API.")> _
        Public Property OnAfterSortEvent() As String
            Get
                Return Me.GetAttribute("onaftersortevent")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("onaftersortevent", Value)
            End Set
        End Property
        <Description("The client-side function that is called before the user edits a cell.")> _
        Public Property OnBeforeCellEditEvent() As String
            Get
                Return Me.GetAttribute("onbeforecelleditevent")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("onbeforecelleditevent", Value)
            End Set
        End Property
        <Description("The client-side event that is called before a column is sorted by the user clicking on a column header or through the API. ")> _
        Public Property OnBeforeSortEvent() As String
            Get
                Return Me.GetAttribute("onbeforesortevent")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("onbeforesortevent", Value)
            End Set
        End Property
        <Description("The client-side function that is called when a Cell in the Grid blurs. The client-side function that is called when a Cell in the Grid gets focus.")> _
        Public Property OnCellBlurEvent() As String
            Get
                Return Me.GetAttribute("oncellblurevent")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("oncellblurevent", Value)
            End Set
        End Property
        <Description("The client-side function that is called when the user clicks a cell. ")> _
        Public Property OnCellClickEvent() As String
            Get
                Return Me.GetAttribute("oncellclickevent")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("oncellclickevent", Value)
            End Set
        End Property
        <Description("The client-side function that is called when a Cell receives focus")> _
        Public Property OnCellFocusEvent() As String
            Get
                Return Me.GetAttribute("oncellfocusevent")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("oncellfocusevent", Value)
            End Set
        End Property
        <Description("The client-side function that is called when data in a Cell in the Grid is modified. Once a cell has been edited, data validation can be performed by specifying a custom function on the OnCellValidateEvent property. If this function returns false the cell value will be reverted to its original value.")> _
        Public Property OnCellValidateEvent() As String
            Get
                Return Me.GetAttribute("oncellvalidateevent")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("oncellvalidateevent", Value)
            End Set
        End Property
        <Description("The client-side function that is called when the user clicks a column header.")> _
        Public Property OnHeaderClickEvent() As String
            Get
                Return Me.GetAttribute("onheaderclickevent")
            End Get
            Set(ByVal Value As String)
                Me.SetAttribute("onheaderclickevent", Value)
            End Set
        End Property
        <Description("Specifies the direction of the sort for a given Column.")> _
        Public Property SortDirection() As SortOrder
            Get
                ' The default "asc" is supplied before parsing. Enum.Parse ignores case, so the
                ' stored text must match a SortOrder member name in any case, and other text makes
                ' it throw ArgumentException. The setter writes value.ToString, the member name,
                ' which parses back to the same value.
                SetDefaultValue("sortdirection", "asc")
                Return CType([Enum].Parse(GetType(SortOrder), Me.GetAttribute("sortdirection"), True), SortOrder)
            End Get
            Set(ByVal value As SortOrder)
                Me.SetAttribute("sortdirection", value.ToString)
            End Set
        End Property
        <Description("Specifies if sorting is enabled on a given Column. Specifies if sorting is enabled on that column.")> _
        Public Property SortEnabled() As Boolean
            Get
                ' Same pattern as Editable: sorting reports True unless the attribute was set
                ' otherwise.
                SetDefaultValue("sortenabled", True)
                Return Me.GetBoolAttribute("sortenabled")
            End Get
            Set(ByVal Value As Boolean)
                Me.SetAttribute("sortenabled", Value)
            End Set
        End Property
        <Description("Specifies whether or not the column will be displayed in the Grid.")> _
        Public Property Visible() As Boolean
            Get
                SetDefaultValue("visible", True)
                Return Me.GetBoolAttribute("visible")
            End Get
            Set(ByVal Value As Boolean)
                Me.SetAttribute("visible", Value)
            End Set
        End Property
        Public Property [Width]() As Integer
            Get
                ' Width reports 100 when unset and is read back through GetIntAttribute. The
                ' setter stores any integer it is given, including zero or negative values.
                SetDefaultValue(_WIDTH, 100)
                Return Me.GetIntAttribute(_WIDTH)
            End Get
            Set(ByVal Value As Integer)
                Me.SetAttribute(_WIDTH, Value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Column for numeric data that adds decimal-separator, grouping-separator and mask attributes,
    ''' each stored as a raw string.
    ''' </summary>
    Public Class NumberColumn
        Inherits Column

        Public Sub New()
            ' Builds a new element from the profile registered for NumberColumn in GridRegistry,
            ' which reaches the base through Column's profile constructor and the GridFactory
            ' instance.
            MyBase.New(GridRegistry.Registrants(GetType(NumberColumn)))
        End Sub
        Public Sub New(ByVal Node As XmlNode)
            ' Wraps a column that already exists as a node in the grid's XML.
            MyBase.New(Node)
        End Sub

        Public Property DecimalSeparator() As String
            Get
                Return Me.GetAttribute("decimalseparator")
            End Get
            Set(ByVal value As String)
                Me.SetAttribute("decimalseparator", value)
            End Set
        End Property
        Public Property GroupingSeparator() As String
            Get
                Return Me.GetAttribute("groupingseparator")
            End Get
            Set(ByVal value As String)
                Me.SetAttribute("groupingseparator", value)
            End Set
        End Property
        Public Property Mask() As String
            Get
                Return Me.GetAttribute("mask")
            End Get
            Set(ByVal value As String)
                Me.SetAttribute("mask", value)
            End Set
        End Property
    End Class

End Namespace

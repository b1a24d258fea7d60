Imports System.ComponentModel
Imports System.Reflection
Imports System.Web.UI

Namespace Web.UI.zalvalin
    ''' <summary>
    ''' A data combo written as its client markup: the ntb:Combo element with its button, its list
    ''' columns and the items of the first page, which the GetPage event supplies.
    ''' </summary>
    <ParseChildren(True), PersistChildren(False), ToolboxData("<{0}:Combo runat=server></{0}:Combo>")> _
    Public Class Combo
        Inherits System.Web.UI.WebControls.WebControl

        ''' <summary>
        ''' Raised by RenderItems once per render outside design mode. The handler puts the first
        ''' page's rows into NextPage. If NextPage is left as something other than an IListSource or
        ''' IEnumerable, no items are written.
        ''' </summary>
        Public Event GetPage As ComboGetPageEventHandler

        ''' <summary>
        ''' Created with the control and exposed only through read-only properties, so the inner
        ''' markup fills these same instances before Render writes them.
        ''' </summary>
        Private m_Button As New Button
        Private m_Columns As New ListColumnDefinitionItems

        Public Sub New()
            ' Passing Unknown leaves the base tag unused: Render is overridden and never calls
            ' MyBase.Render, so the control writes only its own ntb:Combo element and none of the
            ' WebControl style or CssClass attributes.
            MyBase.New(HtmlTextWriterTag.Unknown)
        End Sub

        <PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), NotifyParentProperty(True)> _
        Public ReadOnly Property ComboButton() As Button
            Get
                Return m_Button
            End Get
        End Property

        <PersistenceMode(PersistenceMode.InnerProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), NotifyParentProperty(True)> _
        Public ReadOnly Property ListColumnDefinitionItems() As ListColumnDefinitionItems
            Get
                Return m_Columns
            End Get
        End Property

        <DefaultValue(10)> _
        Public Property PageSize() As Integer
            Get
                ' Kept in ViewState so the value survives postbacks. An unset value reads as 10,
                ' matching DefaultValue, so the designer does not persist it. Zero or negative
                ' values are not checked.
                Dim o As Object = ViewState("PageSize")
                Return If(o Is Nothing, 10, CInt(o))
            End Get
            Set(ByVal value As Integer)
                ViewState("PageSize") = value
            End Set
        End Property

        ''' <summary>
        ''' Writes each public property of obj that holds a text, number or flag as an attribute
        ''' (empty ones are left out).
        ''' </summary>
        Friend Shared Sub WriteObjectProperties(ByVal output As HtmlTextWriter, ByVal obj As Object)
            For Each p As PropertyInfo In obj.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                ' Only readable, non-indexed String or primitive properties qualify (Integer,
                ' Boolean, Double and the like). Enums, Decimal and DateTime are not primitive and
                ' are skipped.
                If p.CanRead AndAlso p.GetIndexParameters().Length = 0 AndAlso (p.PropertyType Is GetType(String) OrElse p.PropertyType.IsPrimitive) Then
                    Dim value As Object = p.GetValue(obj, Nothing)
                    ' Only an empty or Nothing string is dropped. A primitive always converts to
                    ' non-empty text, so 0 or False is still written. For example, a column with
                    ' DataFieldName "Name" and Width "100px" yields DataFieldName="Name"
                    ' Width="100px" but no HeaderLabel.
                    If value IsNot Nothing AndAlso CStr(value) <> "" Then
                        output.WriteAttribute(p.Name, CStr(value), True)
                    End If
                End If
            Next
        End Sub

        Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
            output.WriteBeginTag("ntb:Combo")
            output.WriteAttribute("id", ClientID)
            ' Apart from the id and PageSize, the opening tag carries no attributes.
            output.WriteAttribute("PageSize", PageSize.ToString())
            output.Write(HtmlTextWriter.TagRightChar)
            output.Write(output.NewLine)
            m_Button.Render(output, DesignMode)
            output.WriteFullBeginTag("ntb:ComboList")
            m_Columns.Render(output, DesignMode)
            output.WriteEndTag("ntb:ComboList")
            output.Write(output.NewLine)
            ' Items are written only at run time, so the designer never raises GetPage.
            If Not DesignMode Then RenderItems(output)
            output.WriteEndTag("ntb:Combo")
        End Sub

        ''' <summary>
        ''' The first page: one ntb:ComboItem a row, a cell attribute a column (named by its
        ''' DataFieldName).
        ''' </summary>
        Private Sub RenderItems(ByVal output As HtmlTextWriter)
            Dim e As New ComboGetPageEventArgs(0, PageSize, "", "")
            RaiseEvent GetPage(Me, e)
            Dim rows As IEnumerable = Nothing
            ' A DataTable or DataSet is unwrapped through GetList. Any other IEnumerable is used
            ' as it is. A Nothing NextPage leaves rows Nothing, and no items are written.
            If TypeOf e.NextPage Is IListSource Then
                rows = CType(e.NextPage, IListSource).GetList()
            ElseIf TypeOf e.NextPage Is IEnumerable Then
                rows = CType(e.NextPage, IEnumerable)
            End If
            If rows Is Nothing Then Return
            For Each row As Object In rows
                output.WriteBeginTag("ntb:ComboItem")
                For Each column As ListColumnDefinition In m_Columns
                    ' Each row is evaluated once per column through its DataFieldName path.
                    ' Convert.ToString turns Nothing into "", so such a cell is still written as
                    ' an empty attribute.
                    Dim value As Object = DataBinder.Eval(row, column.DataFieldName)
                    output.WriteAttribute(column.DataFieldName, Convert.ToString(value), True)
                Next
                output.Write(HtmlTextWriter.SelfClosingTagEnd)
                output.Write(output.NewLine)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' One column of the combo's list: the field it shows, its header and width.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class ListColumnDefinition
        ''' <summary>
        ''' Empty defaults let WriteObjectProperties omit any property that was never set.
        ''' </summary>
        Private m_DataFieldName As String = String.Empty
        Private m_HeaderLabel As String = String.Empty
        Private m_Width As String = String.Empty

        <NotifyParentProperty(True), DefaultValue("")> _
        Public Property DataFieldName() As String
            Get
                Return m_DataFieldName
            End Get
            Set(ByVal value As String)
                m_DataFieldName = value
            End Set
        End Property

        <NotifyParentProperty(True), DefaultValue("")> _
        Public Property HeaderLabel() As String
            Get
                Return m_HeaderLabel
            End Get
            Set(ByVal value As String)
                m_HeaderLabel = value
            End Set
        End Property

        <NotifyParentProperty(True), DefaultValue("")> _
        Public Property Width() As String
            Get
                Return m_Width
            End Get
            Set(ByVal value As String)
                m_Width = value
            End Set
        End Property

        Friend Sub Render(ByVal output As HtmlTextWriter, ByVal inDesignMode As Boolean)
            output.WriteBeginTag("ntb:ComboColumnDefinition")
            ' Writes DataFieldName, HeaderLabel and Width by reflection, each only when it is
            ' non-empty.
            Combo.WriteObjectProperties(output, Me)
            output.Write(HtmlTextWriter.SelfClosingTagEnd)
            output.Write(output.NewLine)
        End Sub
    End Class
End Namespace

Imports System.ComponentModel
Imports System.Web.UI
Imports System.Collections.Specialized

Namespace Web.UI.Toolbar
    ''' <summary>
    ''' Base of the toolbar items: a web control with an item id.
    ''' </summary>
    <ToolboxItem(False)> _
    Public Class ToolbarItem
        Inherits System.Web.UI.WebControls.WebControl
        Implements IToolbarItem

        Public Sub New()
            ' With no tag given, the item renders as a span.
            MyBase.New(HtmlTextWriterTag.Span)
        End Sub

        Public Sub New(ByVal tag As HtmlTextWriterTag)
            MyBase.New(tag)
        End Sub

        ''' <summary>
        ''' The item's id; the control ID when none is set.
        ''' </summary>
        <Category("Toolbar"), DefaultValue("")> _
        Public Property ItemId() As String Implements IToolbarItem.ItemId
            Get
                ' An unset ItemId, or one set to Nothing, falls back to the control ID.
                Dim s As String = CType(ViewState("ItemId"), String)
                Return If(s IsNot Nothing, s, ID)
            End Get
            Set(ByVal value As String)
                ViewState("ItemId") = value
            End Set
        End Property

        ''' <summary>
        ''' Whether a disabled item is still rendered.
        ''' </summary>
        <Category("Toolbar"), DefaultValue(True)> _
        Public Property RenderDisabled() As Boolean Implements IToolbarItem.RenderDisabled
            Get
                Dim o As Object = ViewState("RenderDisabled")
                ' Unset means True, so by default a disabled item is still rendered.
                Return o Is Nothing OrElse CBool(o)
            End Get
            Set(ByVal value As Boolean)
                ViewState("RenderDisabled") = value
            End Set
        End Property

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' Only a disabled item with RenderDisabled set to False writes nothing. The Toolbar
            ' still writes an empty cell for it.
            If Enabled OrElse RenderDisabled Then
                MyBase.Render(writer)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A text box item; its text comes back on postback.
    ''' </summary>
    <ToolboxItem(False)> _
    Public Class ToolbarTextBox
        Inherits ToolbarItem
        Implements IPostBackDataHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Input)
        End Sub

        <Category("Toolbar"), DefaultValue("")> _
        Public Property Text() As String
            Get
                Dim s As String = CType(ViewState("Text"), String)
                Return If(s IsNot Nothing, s, String.Empty)
            End Get
            Set(ByVal value As String)
                ViewState("Text") = value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            ' The name is the UniqueID, so the posted value comes back under the key the page
            ' passes to LoadPostData.
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, Text)
            MyBase.AddAttributesToRender(writer)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            ' A missing key leaves Text unchanged. True is returned only for a real change, which
            ' tells the page the data changed.
            Dim posted As String = postCollection(postDataKey)
            If posted Is Nothing OrElse posted = Text Then Return False
            Text = posted
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

    ''' <summary>
    ''' The items of a Toolbar.
    ''' </summary>
    Public Class ToolbarItemCollection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As ToolbarItem
            Get
                ' Add accepts only ToolbarItem, so this cast holds for every entry added through
                ' it.
                Return CType(List(index), ToolbarItem)
            End Get
        End Property

        Public Function Add(ByVal item As ToolbarItem) As Integer
            Return List.Add(item)
        End Function
    End Class

    ''' <summary>
    ''' A toolbar: its items rendered in a row.
    ''' </summary>
    <ToolboxData("<{0}:Toolbar runat=server></{0}:Toolbar>"), ParseChildren(True, "Items"), PersistChildren(False), _
     Designer(GetType(Design.ToolbarDesigner))> _
    Public Class Toolbar
        Inherits System.Web.UI.WebControls.WebControl
        Implements INamingContainer

        ''' <summary>
        ''' The page parser fills this from the Items inner property. The collection itself is not
        ''' kept in ViewState.
        ''' </summary>
        Private _items As New ToolbarItemCollection

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Table)
        End Sub

        <PersistenceMode(PersistenceMode.InnerDefaultProperty), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Items() As ToolbarItemCollection
            Get
                Return _items
            End Get
        End Property

        Protected Overrides Sub CreateChildControls()
            ' Clearing first stops the items from being added twice if the child controls are
            ' rebuilt.
            Controls.Clear()
            For Each item As ToolbarItem In _items
                Controls.Add(item)
            Next
        End Sub

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            ' Items are added to Controls during Init. This puts them in the control tree before
            ' ViewState and post data are loaded, which ToolbarTextBox needs to get its text back.
            EnsureChildControls()
            MyBase.OnInit(e)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            ' The output is one table row with one cell per item, in collection order. Items are
            ' rendered here straight from the collection, not through Controls.
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            For Each item As ToolbarItem In _items
                writer.RenderBeginTag(HtmlTextWriterTag.Td)
                item.RenderControl(writer)
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
        End Sub
    End Class
End Namespace

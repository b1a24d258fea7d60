' A collection editor for toolbars, plus two typed CollectionBase lists. ToolbarCollectionEditor
' lets the base class build its form, then finds the form's PropertyGrid and turns on its help
' pane and toolbar. New items it creates are always Toolbar objects. The Editor attribute binds
' ToolbarCollection to this editor and binds ListItemCollection to ListItemCollectionEditor.
#Region "Using"

Imports System.Collections
Imports System.ComponentModel.Design
Imports System.ComponentModel

Imports System.Web.UI
Imports System.Web.UI.WebControls


#End Region

Namespace Web.UI.pinToolbar
   Public Class ToolbarCollectionEditor
        Inherits CollectionEditor

        Public Sub New(ByVal t As Type)
            MyBase.New(t)
        End Sub 'New

        Protected Overrides Function CreateCollectionForm() As CollectionEditor.CollectionForm
            Dim form As CollectionForm = MyBase.CreateCollectionForm()
            InitializeForm(form)
            Return form
        End Function 'CreateCollectionForm

        ''' <summary>
        ''' With a single type listed, the designer's Add button creates a Toolbar without offering
        ''' a choice of type.
        ''' </summary>
        Protected Overrides Function CreateNewItemTypes() As Type()
            Return New Type() {GetType(Toolbar)}
        End Function 'CreateNewItemTypes


        Protected Sub InitializeForm(ByVal form As CollectionEditor.CollectionForm)
            ' Only the form's top-level controls are searched, and the test is an exact type
            ' match, so a PropertyGrid subclass is skipped. The loop stops at the first match, and
            ' if none is found the form is returned unchanged.
            For Each ctrl As System.Windows.Forms.Control In form.Controls
                If ctrl.[GetType]() Is GetType(System.Windows.Forms.PropertyGrid) Then
                    InitializePropertyGrid(DirectCast(ctrl, System.Windows.Forms.PropertyGrid))
                    Return
                End If
            Next
        End Sub 'InitializeForm

        Protected Sub InitializePropertyGrid(ByVal propGrid As System.Windows.Forms.PropertyGrid)
            propGrid.BackColor = System.Drawing.SystemColors.Control
            propGrid.HelpVisible = True
            propGrid.ToolbarVisible = True
        End Sub 'InitializePropertyGrid

        Private WithEvents objButton As System.Windows.Forms.Button
        Private Sub objButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles objButton.Click
            MsgBox("Button Clicked")
        End Sub
    End Class ' ToolbarCollectionEditor

    <Editor(GetType(ToolbarCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Class ToolbarCollection
        Inherits CollectionBase

        Public Function Add(ByVal value As Toolbar) As Integer
            List.Add(value)
            ' The new item's index. For example, adding to an empty collection returns 0.
            Return (List.Count - 1)
        End Function 'Add


        Public Default Property Item(ByVal index As Integer) As Toolbar
            Get
                ' DirectCast throws InvalidCastException if the stored item is not a Toolbar. An
                ' index outside 0 to Count minus 1 throws ArgumentOutOfRangeException.
                Return DirectCast(List(index), Toolbar)
            End Get
            Set(ByVal value As Toolbar)
                List(index) = value
            End Set
        End Property 'Item

        Public Sub New()
            MyBase.New()
        End Sub 'New

    End Class 'ToolbarCollection

    <Editor(GetType(ListItemCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Class ListItemCollection
        Inherits CollectionBase

        Public Function Add(ByVal value As ListItem) As Integer
            List.Add(value)
            Return (List.Count - 1)
        End Function

        Public Default Property Item(ByVal index As Integer) As ListItem
            Get
                ' Behaves like the Toolbar indexer: the cast fails on a non-ListItem, and an
                ' out-of-range index throws.
                Return DirectCast(List(index), ListItem)
            End Get
            Set(ByVal value As ListItem)
                List(index) = value
            End Set
        End Property 'Item

        Public Sub New()
            MyBase.New()
        End Sub 'New

    End Class 'ListItemCollection

End Namespace ' MimeVex.Web.UI.pinToolbar

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms

Imports System.Windows.Forms.Design
Namespace Web.UI
''' <summary>
''' Base for design-time drop-down editors: a derived class fills a ListBox, and the picked entry
''' becomes the property value.
''' </summary>
Public MustInherit Class ObjectListEditor
    Inherits UITypeEditor

    Private _width As Integer = 150
    Private _itemsShow As Integer = 5
    Private _sorted As Boolean = True

    ''' <summary>
    ''' ListBox width in pixels. Minimum value is 100px.
    ''' </summary>
    Protected Overridable Property Width() As Integer
        Get
            Return _width
        End Get
        Set(ByVal value As Integer)
            ' Values below 100 throw, and the previous width is kept.
            If value < 100 Then
                Throw New ArgumentException("ListBox width must at least be equal 100px.", "Width")
            Else
                _width = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Visible items in the list. Minimum value is 3.
    ''' </summary>
    Protected Overridable Property ItemsShow() As Integer
        Get
            Return _itemsShow
        End Get
        Set(ByVal value As Integer)
            ' Values below 3 throw, and the previous count is kept.
            If value < 3 Then
                Throw New ArgumentException("The list must show at least 3 items.", "ItemsShow")
            Else
                _itemsShow = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sort list alphabetically.
    ''' </summary>
    Protected Overridable Property Sorted() As Boolean
        Get
            Return _sorted
        End Get
        Set(ByVal value As Boolean)
            _sorted = value
        End Set
    End Property

    Protected svc As IWindowsFormsEditorService
    Private keyPressed As Boolean

    ''' <summary>
    ''' In this function we should filter properties of specified type and insert
    ''' them into Items collection of ListBox. After initialization of listbox
    ''' service should call DropDownControl function.
    ''' </summary>
    ''' <param name="items"></param>
    ''' <param name="components"></param>
    Protected MustOverride Sub InsertItems(ByVal items As ListBox.ObjectCollection, ByVal components As ComponentCollection)

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        ' Without a context or provider there is nothing to show, so the value comes back
        ' unchanged.
        If context Is Nothing OrElse provider Is Nothing Then
            Return value
        End If

        ' Pricate service for displaying DropDown
        svc = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

        ' Without the editor service no drop-down can open, so the value comes back unchanged.
        If svc Is Nothing Then
            Return value
        End If

        ' Create one if it empty. I do not use Using block
        ' Because if Editvalue do not change property itself this
        ' ListBox instance is gone.

        Dim lb As New ListBox

        ' Get container components for particular control instance
        Dim components As ComponentCollection = context.Container.Components

        ' Insert items derived classes will filter
        ' necessary components and insert them in this listbox
        InsertItems(lb.Items, components)

        ' Selected item from list
        lb.SelectedItem = value
        lb.BorderStyle = BorderStyle.None
        lb.Sorted = Sorted
        lb.Width = Width
        ' Shows ItemsShow rows at most, else one spare row. With ItemsShow 7, 3 items give 4 rows,
        ' 10 items give 7, and an empty list gives 1.
        lb.Height = lb.ItemHeight * (If(lb.Items.Count > ItemsShow, ItemsShow, lb.Items.Count + 1))

        ' In this event we close dropdown
        ' button if user select item from list
        AddHandler lb.SelectedIndexChanged, AddressOf lb_SelectedIndexChanged
        ' A key press marks the next selection change as keyboard-driven, so arrow keys move
        ' through the list without closing it.
        AddHandler lb.KeyDown, AddressOf lb_KeyDown
        AddHandler lb.KeyUp, AddressOf lb_KeyUp
        keyPressed = False

        ' This methods shows dropdown control (ListBox)
        svc.DropDownControl(lb)

        ' Check if user select something
        If lb.SelectedIndex <> -1 Then
            ' DropDownControl returns only after the drop-down closes. With nothing selected, the
            ' original value is returned.
            value = lb.SelectedItem
        End If

        Return value
    End Function

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        ' Show dropdown list
        Return UITypeEditorEditStyle.DropDown
    End Function

    ''' <summary>
    ''' A mouse pick closes the drop-down; a change caused by a key press leaves it open.
    ''' </summary>
    Private Sub lb_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not keyPressed Then
            svc.CloseDropDown()
        End If

        ' The flag is reset after every change, so only the change right after a key press keeps
        ' the list open.
        keyPressed = False
    End Sub

    ' Use for select list item with keyboard 
    Private Sub lb_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        keyPressed = True
    End Sub

    Private Sub lb_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        keyPressed = False
    End Sub

End Class
''' <summary>
''' Editor that lists the DataGrid instances of the container.
''' </summary>
Public Class SelectDataGrid
    Inherits ObjectListEditor

    Public Sub New()
        ' 7 is above the base minimum of 3, so the setter does not throw.
        ItemsShow = 7 ' Set custom value for visible items
    End Sub

    Protected Overrides Sub InsertItems(ByVal items As ListBox.ObjectCollection, ByVal components As ComponentCollection)
        ' Enum all components and find only DataGrid instances
        Dim i As Integer
        For i = 0 To components.Count - 1
            If (TypeOf (components(i)) Is System.Web.UI.WebControls.DataGrid) Then
                ' Only the ID string is added, so the edited property receives a grid ID, not the
                ' grid object.
                items.Add((DirectCast(components(i), System.Web.UI.WebControls.DataGrid)).ID)
            End If
        Next
    End Sub
End Class
End Namespace

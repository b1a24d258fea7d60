Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Drawing.Design

Namespace Web.UI

    ''' <summary>
    ''' This is a property-grid drop-down that lists items taken from the design container.
    ''' Subclasses decide which components become items.
    ''' </summary>
    Public MustInherit Class GirdViewObjectListEditor
        Inherits UITypeEditor

        Protected svc As IWindowsFormsEditorService
        Private _width As Integer = 150
        Private _itemsShow As Integer = 5
        Private _sorted As Boolean = True
        Private keyPressed As Boolean

        Protected Overridable Property Width() As Integer
            Get
                Return _width
            End Get
            Set(ByVal Value As Integer)
                ' Both setters reject values below their minimum with ArgumentException, so
                ' subclasses can only raise these limits or stay at them.
                If Value < 100 Then
                    Throw New ArgumentException("ListBox width must at least be equal 100px.", "Width")
                End If
                _width = Value
            End Set
        End Property


        Protected Overridable Property ItemsShow() As Integer
            Get
                Return _itemsShow
            End Get
            Set(ByVal Value As Integer)
                If Value < 3 Then
                    Throw New ArgumentException("The list must show at least 3 items.", "ItemsShow")
                End If
                _itemsShow = Value
            End Set
        End Property


        Protected Overridable Property Sorted() As Boolean
            Get
                Return _sorted
            End Get
            Set(ByVal Value As Boolean)
                _sorted = Value
            End Set
        End Property


        ''' <summary>
        ''' If we want to change the values of the controls in
        '''   the property grid when a custom type editor is used,
        '''   then we have to set the value of the control that is
        '''   passed into EditValue and then return the modified
        '''   value
        ''' </summary>
        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            ' Without a context, a provider or an editor service, the incoming value is returned
            ' unchanged.
            If Not (context Is Nothing) AndAlso Not provider Is Nothing Then
                svc = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
                If Not (svc Is Nothing) Then
                    Dim lb As ListBox = New ListBox()
                    Dim componentCollection As Global.System.ComponentModel.ComponentCollection = context.Container.Components
                    InsertItems(lb.Items, componentCollection)
                    ' The current value is selected before the handlers are attached, so this
                    ' first selection does not close the drop-down.
                    lb.SelectedItem = value
                    lb.BorderStyle = BorderStyle.None
                    lb.Sorted = Sorted
                    lb.Width = Width
                    ' With more items than ItemsShow the list shows ItemsShow rows, and otherwise
                    ' one row more than the items: 3 items give 4 rows, and 10 items with
                    ' ItemsShow 7 give 7 rows.
                    lb.Height = lb.ItemHeight * If(lb.Items.Count > ItemsShow, ItemsShow, lb.Items.Count + 1)
                    keyPressed = False
                    AddHandler lb.SelectedIndexChanged, AddressOf lb_SelectedIndexChanged
                    AddHandler lb.KeyDown, AddressOf lb_KeyDown
                    '
                    'svc is the edit service we obtained by using the
                    ' provider
                    ' Drop it immediately as a modless dialog
                    '
                    svc.DropDownControl(lb)
                    ' If the user hits ESC, no item is selected and the
                    ' passed value is kept
                    If lb.SelectedIndex <> -1 Then
                        value = lb.SelectedItem
                    End If
                End If
            End If
            Return value
        End Function


        '
        ' Tells the property grid that we are going to use a
        '  drop-down list to edit the property
        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function

        ''' <summary>
        ''' A mouse choice closes the list at once. A key press only moves the selection, and the
        ''' flag is cleared after each change so that the next click closes the list again.
        ''' </summary>
        Private Sub lb_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not keyPressed Then
                svc.CloseDropDown()
            End If
            keyPressed = False
        End Sub

        Private Sub lb_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            keyPressed = True
        End Sub

        Protected MustOverride Sub InsertItems(ByVal items As ListBox.ObjectCollection, ByVal components As System.ComponentModel.ComponentCollection)
    End Class

    Public Class SelectGridView
        Inherits GirdViewObjectListEditor


        Public Sub New()
            ' A value of 7 keeps to the minimum of 3 enforced by ItemsShow.
            Me.ItemsShow = 7
        End Sub

        Protected Overrides Sub InsertItems(ByVal items As ListBox.ObjectCollection, ByVal components As System.ComponentModel.ComponentCollection)
            For i As Integer = 0 To components.Count - 1
                If TypeOf components(i) Is System.Web.UI.WebControls.GridView Then
                    ' The list holds GridView ID strings, so the edited property receives an ID
                    ' and not the control. Components that are not GridViews are skipped.
                    items.Add(DirectCast(components(i), System.Web.UI.WebControls.GridView).ID)
                End If
            Next
        End Sub

    End Class
End Namespace

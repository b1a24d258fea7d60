Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports MimeVex.Win.UI.SizeLib

<Collection("SizeLib")>
Public Class SizeLibDesignTests

    ''' <summary>
    ''' What a PropertyGrid hands a UITypeEditor: the edited item and a drop-down service. The
    ''' drop-down lists the picker's leaves, selects Pick (if any) and presses Ok, else Cancel.
    ''' </summary>
    Private Class DropDownHost
        Implements ITypeDescriptorContext, IWindowsFormsEditorService

        ''' <summary>
        ''' The edited SLPropertyItem. It is the context's Instance, and its "Property" descriptor
        ''' is the context's PropertyDescriptor.
        ''' </summary>
        Public Item As Object
        ''' <summary>
        ''' Full path of the node to select before pressing Ok. Nothing presses Cancel instead.
        ''' </summary>
        Public Pick As String
        ''' <summary>
        ''' FullPath of every node in the picker tree that has no children, filled by Collect.
        ''' </summary>
        Public Leaves As New List(Of String)
        ''' <summary>
        ''' Path of the node that was selected when the drop-down opened, if any.
        ''' </summary>
        Public Preselected As String
        ''' <summary>
        ''' Whether Ok was enabled with the first branch selected. It stays True when the tree has
        ''' no branches.
        ''' </summary>
        Public OkEnabledOnBranch As Boolean = True

        ''' <summary>
        ''' Walks the whole tree depth first: nodes with children go to branches, and the rest to
        ''' Leaves.
        ''' </summary>
        Private Sub Collect(ByVal nodes As TreeNodeCollection, ByVal branches As List(Of TreeNode))
            For Each node As TreeNode In nodes
                If node.Nodes.Count = 0 Then Leaves.Add(node.FullPath) Else branches.Add(node)
                Collect(node.Nodes, branches)
            Next
        End Sub

        ''' <summary>
        ''' Hosts the picker on a shown form so its controls are created, then inspects it. Single
        ''' expects exactly one TreeView and one Panel of buttons, and throws otherwise. The
        ''' preselection is recorded before the selection moves to the first branch to read Ok's
        ''' state.
        ''' </summary>
        Public Sub DropDownControl(ByVal control As Control) Implements IWindowsFormsEditorService.DropDownControl
            Using host As New Form()
                host.Controls.Add(control)
                host.Show()
                Dim tree As TreeView = control.Controls.OfType(Of TreeView)().Single()
                Dim buttons = control.Controls.OfType(Of Panel)().Single().Controls.OfType(Of Button)()
                If tree.SelectedNode IsNot Nothing Then Preselected = tree.SelectedNode.FullPath
                Dim branches As New List(Of TreeNode)
                Collect(tree.Nodes, branches)
                If branches.Count > 0 Then
                    tree.SelectedNode = branches(0)
                    OkEnabledOnBranch = buttons.Single(Function(b) b.Text = "Ok").Enabled
                End If
                If Pick Is Nothing Then
                    buttons.Single(Function(b) b.Text = "Cancel").PerformClick()
                Else
                    ' FindNode returns Nothing for a path not in the tree, and Ok is then pressed
                    ' with nothing selected.
                    tree.SelectedNode = FindNode(tree.Nodes, Pick)
                    buttons.Single(Function(b) b.Text = "Ok").PerformClick()
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Searches depth first, comparing the same FullPath strings that Collect records.
        ''' </summary>
        Private Shared Function FindNode(ByVal nodes As TreeNodeCollection, ByVal path As String) As TreeNode
            For Each node As TreeNode In nodes
                If node.FullPath = path Then Return node
                Dim found As TreeNode = FindNode(node.Nodes, path)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        End Sub

        Public Function ShowDialog(ByVal dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            ' Throws, so a test fails if the editor asks for a modal dialog instead of a
            ' drop-down.
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' Hands out only the editor service, which is this object.
        ''' </summary>
        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            If serviceType Is GetType(IWindowsFormsEditorService) Then Return Me
            Return Nothing
        End Function

        Public ReadOnly Property Container As IContainer Implements ITypeDescriptorContext.Container
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Instance As Object Implements ITypeDescriptorContext.Instance
            Get
                Return Item
            End Get
        End Property

        Public ReadOnly Property PropertyDescriptor As PropertyDescriptor Implements ITypeDescriptorContext.PropertyDescriptor
            Get
                Return TypeDescriptor.GetProperties(Item)("Property")
            End Get
        End Property

        Public Sub OnComponentChanged() Implements ITypeDescriptorContext.OnComponentChanged
        End Sub

        Public Function OnComponentChanging() As Boolean Implements ITypeDescriptorContext.OnComponentChanging
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Looks up the UITypeEditor declared on the item's Property and runs it from the current
    ''' value. This host serves as both the context and the service provider.
    ''' </summary>
    Private Shared Function EditProperty(ByVal host As DropDownHost, ByVal item As SLPropertyItem) As Object
        host.Item = item
        Dim editor As UITypeEditor = CType(TypeDescriptor.GetProperties(item)("Property").GetEditor(GetType(UITypeEditor)), UITypeEditor)
        Return editor.EditValue(host, host, item.Property)
    End Function

    <Fact>
    Public Sub ThePickerListsPropertiesOfTheTypeAndReturnsThePickedPath()
        Dim box As New Panel()
        box.Controls.Add(New Button())
        Dim entry As New SLControl()
        entry.Control = box
        Dim item As New SLPropertyItem(ScaleType.FontScale, "", PropertyType.Font)
        entry.Properties.Add(item)

        ' The panel holds one button, so the picker can reach Controls.Button[0].Font.
        Dim host As New DropDownHost With {.Pick = "Controls.Button[0].Font"}
        Assert.Equal("Controls.Button[0].Font", EditProperty(host, item))
        ' The leaves include the panel's own Font but not Size, and Ok is disabled while a branch
        ' is selected.
        Assert.Contains("Font", host.Leaves)
        Assert.DoesNotContain("Size", host.Leaves)
        Assert.False(host.OkEnabledOnBranch)

        item.Property = "Controls.Button[0].Font"
        ' With no Pick the drop-down cancels, and the current value comes back. The tree opened
        ' with that path already selected.
        Dim again As New DropDownHost()
        Assert.Equal("Controls.Button[0].Font", EditProperty(again, item))
        Assert.Equal("Controls.Button[0].Font", again.Preselected)
    End Sub

    <Fact>
    Public Sub RangesConvertToAndFromMinMaxStringsAndDesignerCode()
        Dim converter As TypeConverter = TypeDescriptor.GetConverter(GetType(SLSizeSize))
        Dim range As New SLSizeSize(New Size(10, 20), New Size(30, 40))
        ' A range is written as minimum;maximum, with each size as "width, height". A string with
        ' one size has no maximum and throws.
        Assert.Equal("10, 20;30, 40", converter.ConvertToString(range))
        Dim back As SLSizeSize = CType(converter.ConvertFromString("10, 20;30, 40"), SLSizeSize)
        Assert.Equal(New Size(30, 40), back.Maximum)
        ' A complete InstanceDescriptor lets designer code rebuild the range with one constructor
        ' call.
        Dim code As InstanceDescriptor = CType(converter.ConvertTo(range, GetType(InstanceDescriptor)), InstanceDescriptor)
        Assert.True(code.IsComplete)
        Assert.Equal(New Size(10, 20), CType(code.Invoke(), SLSizeSize).Minimum)
        Assert.Throws(Of ArgumentException)(Function() converter.ConvertFromString("10, 20"))

        Dim fonts As TypeConverter = TypeDescriptor.GetConverter(GetType(SLFontSize))
        Assert.Equal(14.0F, CType(fonts.ConvertFromString("6;14"), SLFontSize).Maximum)

        Dim entries As TypeConverter = TypeDescriptor.GetConverter(GetType(SLControl))
        Dim entry As New SLControl()
        ' An entry shows its control's Name in brackets, or [None] without a control. Its
        ' descriptor is incomplete, so its other properties are written separately.
        Assert.Equal("[None]", entries.ConvertToString(entry))
        entry.Control = New Button() With {.Name = "OkButton"}
        Assert.Equal("[OkButton]", entries.ConvertToString(entry))
        Assert.False(CType(entries.ConvertTo(entry, GetType(InstanceDescriptor)), InstanceDescriptor).IsComplete)
    End Sub
    <Fact>
    Public Sub TheResizerDesignerTracksTheControlsOnTheDesignedForm()
        ' A design surface for a form: creating the resizer on it sets MainContainer to the root
        ' form and picks up the button already there. A button added later is tracked, and a
        ' destroyed one is dropped.
        Using surface As New DesignSurface(GetType(Form))
            Dim host As IDesignerHost = CType(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim root As Form = CType(host.RootComponent, Form)
            Dim first As Button = CType(host.CreateComponent(GetType(Button)), Button)
            root.Controls.Add(first)
            Dim resizer As SLResizer = CType(host.CreateComponent(GetType(SLResizer)), SLResizer)
            Assert.Same(root, resizer.MainContainer)
            Assert.True(resizer.Controls.ContainsControl(first))
            Dim second As Button = CType(host.CreateComponent(GetType(Button)), Button)
            root.Controls.Add(second)
            host.DestroyComponent(first)
            Assert.False(resizer.Controls.ContainsControl(first))
            Assert.True(resizer.Controls.ContainsControl(second))
        End Using
    End Sub
End Class

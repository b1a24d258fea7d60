' A picker that lists, as a tree, the browsable writable properties of one kind (font, numeric,
' image, size or point) reachable from a given object, and reports the chosen property as a tree
' path. The constructor builds the tree with PopulatePropertiesTree, which recurses through nested
' objects and collections via TypeDescriptor and uses MyObjects as a visited set so that cycles
' end. If a propertyPath is given, the matching node is then preselected. Selecting a leaf enables
' OK; OK, or a double-click on a leaf, stores the node's FullPath in PropertyPath and raises
' OKClicked, while Cancel raises CancelClicked.
Imports System
Imports System.ComponentModel
Imports System.Resources
Imports System.Reflection
Imports System.Data
Imports System.Collections
Imports System.Windows.Forms

Namespace Win.UI.SizeLib
<ToolboxItem(False)> Partial Friend Class CtlPropertyPicker

    Public Sub New(ByVal propType As PropertyType, ByVal objectClass As Object, ByVal propertyPath As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        MyObjects.Add(objectClass)
        ' The root was marked visited just before, so a property pointing back to it is not walked
        ' again; clearing afterwards drops every reference the walk collected.
        PopulatePropertiesTree(objectClass, TrvProperties.Nodes, propType)
        MyObjects.Clear()

        PPropertyPath = propertyPath
        If PPropertyPath <> String.Empty Then
            SetSelectedPropertyNode(TrvProperties.Nodes)
        End If
    End Sub

    ''' <summary>
    ''' Holds the path given to the constructor until OK is pressed, then the FullPath of the chosen
    ''' node.
    ''' </summary>
    Protected PPropertyPath As String = String.Empty
    ''' <summary>
    ''' Objects already reached during the current walk, compared by reference; entries are not
    ''' removed during the walk, so an object reachable by two routes appears only under the first.
    ''' </summary>
    Private MyObjects As New ArrayList
#Region " Private Functions "
    ''' <summary>
    ''' Matches the exact declared type with Is, so a property typed as a subclass, such as Bitmap
    ''' for Image, is not accepted; the second font type is matched only by its full name string.
    ''' </summary>
    Private Function IsPropertyValid(ByVal MyPropertyDescriptor As PropertyDescriptor, ByVal MyPropertyType As PropertyType) As Boolean
        Select Case MyPropertyType
            Case PropertyType.Font
                If MyPropertyDescriptor.PropertyType Is GetType(System.Drawing.Font) Then
                    Return True
                ElseIf MyPropertyDescriptor.PropertyType.FullName = "Infragistics.Win.FontData" Then
                    Return True
                End If
            Case PropertyType.Numeric
                If MyPropertyDescriptor.PropertyType Is GetType(Byte) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(SByte) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(Int16) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(UInt16) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(Int32) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(UInt32) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(Int64) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(UInt64) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(Single) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(Double) OrElse _
                    MyPropertyDescriptor.PropertyType Is GetType(Decimal) Then
                    Return True
                End If
            Case PropertyType.Image
                If MyPropertyDescriptor.PropertyType Is GetType(System.Drawing.Image) Then
                    Return True
                End If
            Case PropertyType.Size
                If MyPropertyDescriptor.PropertyType Is GetType(System.Drawing.Size) Then
                    Return True
                End If
            Case PropertyType.Point
                If MyPropertyDescriptor.PropertyType Is GetType(System.Drawing.Point) Then
                    Return True
                End If
        End Select
        Return False
    End Function
    Private Function MyObjectEquals(ByVal MyObject As Object) As Boolean
        ' The list is locked while it is scanned; matching is by reference only, so equal but
        ' distinct objects count as new.
        SyncLock MyObjects
            For Each Obj As Object In MyObjects
                If Object.ReferenceEquals(Obj, MyObject) Then
                    Return True
                End If
            Next
        End SyncLock
        Return False
    End Function
    ''' <summary>
    ''' Returns True when this object or anything beneath it has a matching property; branch nodes
    ''' are added only in that case, so every leaf of the finished tree is a matching property.
    ''' </summary>
    Private Function PopulatePropertiesTree(ByVal [MyClass] As Object, ByVal MyTreeNodes As TreeNodeCollection, ByVal MyPropertyType As PropertyType) As Boolean
        Dim RetVal As Boolean = False
        Dim PropDescriptors As PropertyDescriptorCollection = TypeDescriptor.GetProperties([MyClass])
        For x As Integer = 0 To PropDescriptors.Count - 1
            ' Each property gets its own Try, so a getter or cast that throws drops only that
            ' property.
            Try
                Dim PropDescriptor As PropertyDescriptor = PropDescriptors(x)
                If Not PropDescriptor.PropertyType Is GetType(SLControl) Then
                    If Not PropDescriptor.PropertyType.GetInterface("ICollection") Is Nothing Then
                        ' The items are copied into an ArrayList before the walk; a Nothing value
                        ' makes the ArrayList constructor throw, and the Catch below then skips
                        ' the property.
                        Dim OldCollection As New ArrayList(CType(PropDescriptor.GetValue([MyClass]), ICollection))
                        If OldCollection Is Nothing Then Continue For
                        If MyObjectEquals(OldCollection) Then Continue For
                        Dim NewNode As New TreeNode(PropDescriptor.Name)
                        MyObjects.Add(OldCollection)
                        Dim index As Integer = 0
                        For Each Obj As Object In OldCollection
                            If Not MyObjectEquals(Obj) Then
                                MyObjects.Add(Obj)
                                Dim NewCollectionNode As TreeNode = New TreeNode(Obj.GetType.Name & "[" & index.ToString & "]")
                                If PopulatePropertiesTree(Obj, NewCollectionNode.Nodes, MyPropertyType) Then
                                    NewNode.Nodes.Add(NewCollectionNode)
                                    RetVal = True
                                End If
                                ' Only items not yet visited take a number, so for items a, a, b
                                ' the nodes are named [0] and [1]; the branch below numbers items
                                ' by position instead.
                                index += 1
                            End If
                        Next
                        If NewNode.Nodes.Count > 0 Then
                            MyTreeNodes.Add(NewNode)
                        End If
                    Else
                        ' Collection types that do not implement ICollection are recognised by
                        ' namespace and type name, and their items are read from an All property
                        ' cast to Object().
                        If PropDescriptor.PropertyType.Namespace.IndexOf("Infragistics.") > -1 AndAlso _
                            PropDescriptor.PropertyType.Name.IndexOf("Collection") > -1 Then
                            Dim OldCollection As Object = PropDescriptor.GetValue([MyClass])
                            If Not OldCollection Is Nothing Then
                                If MyObjectEquals(OldCollection) Then Continue For
                                Dim NewNode As New TreeNode(PropDescriptor.Name)
                                MyObjects.Add(OldCollection)
                                Dim AllProperty As PropertyDescriptor = TypeDescriptor.GetProperties(OldCollection)("All")
                                If Not AllProperty Is Nothing Then
                                    Dim AllCollection() As Object = CType(AllProperty.GetValue(OldCollection), Object())
                                    If Not AllCollection Is Nothing Then
                                        Dim index As Integer = 0
                                        For Each Obj As Object In AllCollection
                                            If Not MyObjectEquals(Obj) Then
                                                MyObjects.Add(Obj)
                                                Dim NewCollectionNode As TreeNode = New TreeNode(Obj.GetType.Name & "[" & index.ToString & "]")
                                                If PopulatePropertiesTree(Obj, NewCollectionNode.Nodes, MyPropertyType) Then
                                                    NewNode.Nodes.Add(NewCollectionNode)
                                                    RetVal = True
                                                End If
                                            End If
                                            ' Here the index counts every item, visited or not, so
                                            ' for a, a, b the nodes are [0] and [2], matching the
                                            ' item's position in All.
                                            index += 1
                                        Next
                                    End If
                                End If
                                If NewNode.Nodes.Count > 0 Then
                                    MyTreeNodes.Add(NewNode)
                                End If
                            End If
                        Else
                            ' Only browsable, writable properties count, and read-only ones are
                            ' neither listed nor searched. A writable property of another type is
                            ' descended into when its value has properties of its own, and it
                            ' appears only if something below it matches.
                            If PropDescriptor.IsBrowsable AndAlso Not PropDescriptor.IsReadOnly Then
                                If IsPropertyValid(PropDescriptor, MyPropertyType) AndAlso _
                                    PropDescriptor.IsBrowsable AndAlso Not PropDescriptor.IsReadOnly Then
                                    Dim NewNode As New TreeNode(PropDescriptor.Name)
                                    MyTreeNodes.Add(NewNode)
                                    RetVal = True
                                Else
                                    If PropDescriptor.IsBrowsable Then
                                        Dim Pvalue As Object = PropDescriptor.GetValue([MyClass])
                                        If Not Pvalue Is Nothing Then
                                            Try
                                                If TypeDescriptor.GetProperties(Pvalue).Count > 0 Then
                                                    If MyObjectEquals(Pvalue) Then Continue For
                                                    ' Marking the value visited before recursing stops a
                                                    ' self-referencing object from recursing forever.
                                                    MyObjects.Add(Pvalue)
                                                    Dim NewNode As New TreeNode(PropDescriptor.Name)
                                                    If PopulatePropertiesTree(Pvalue, NewNode.Nodes, MyPropertyType) Then
                                                        MyTreeNodes.Add(NewNode)
                                                        RetVal = True
                                                    End If
                                                End If
                                            Catch
                                            End Try
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch
            End Try
        Next
        Return RetVal
    End Function
    ''' <summary>
    ''' Depth-first search for the node whose FullPath equals PPropertyPath; once any node is
    ''' selected, every level stops. FullPath joins node texts with the tree's PathSeparator, so
    ''' with the default backslash a Font node under Appearance matches "Appearance\Font".
    ''' </summary>
    Private Sub SetSelectedPropertyNode(ByVal MyNodes As TreeNodeCollection)
        For Each tn As TreeNode In MyNodes
            If TrvProperties.SelectedNode Is Nothing Then
                If tn.FullPath = PPropertyPath Then
                    TrvProperties.SelectedNode = tn
                    Exit For
                ElseIf tn.Nodes.Count > 0 Then
                    ' search the next level
                    SetSelectedPropertyNode(tn.Nodes)
                End If
            Else
                Exit For
            End If
        Next
    End Sub
#End Region

#Region " Internal Properties "
    ReadOnly Property PropertyPath() As String
        Get
            PropertyPath = PPropertyPath
        End Get
    End Property
#End Region

#Region " Internal Events "
    Public Event CancelClicked As EventHandler
    Public Event OKClicked As EventHandler
#End Region

#Region " Event Handler (Private) "
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent CancelClicked(Me, System.EventArgs.Empty)
    End Sub ' BtnCancel_Click
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Relies on a node being selected: the button is enabled only after a leaf is selected,
        ' and the double-click route selects the node first.
        PPropertyPath = TrvProperties.SelectedNode.FullPath
        RaiseEvent OKClicked(Me, EventArgs.Empty)
    End Sub ' BtnOk_Click
    Private Sub TrvProperties_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' Only leaves are matching properties; branch nodes are objects or collections, so OK
        ' stays disabled for them.
        If e.Node.Nodes.Count = 0 Then
            BtnOk.Enabled = True
        Else
            BtnOk.Enabled = False
        End If
    End Sub
    Private Sub TrvProperties_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' DoubleClick carries no position, so the node is found by converting the screen cursor
        ' position to tree coordinates.
        Dim hoverNode As TreeNode = Me.TrvProperties.GetNodeAt(Me.TrvProperties.PointToClient(System.Windows.Forms.Cursor.Position))
        If Not hoverNode Is Nothing Then
            If hoverNode.Nodes.Count = 0 Then
                Me.TrvProperties.SelectedNode = hoverNode
                ' Calls the OK handler directly, so OKClicked fires whatever the button's enabled
                ' state is.
                BtnOk_Click(Me, EventArgs.Empty)
            End If
        End If
    End Sub
#End Region

End Class
End Namespace

Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System
Imports System.Drawing
Imports System.Web.UI

Namespace Web.UI.pinToolbar
  ''' <summary>
  ''' Designer collection editor for toolbar items. It offers a fixed set of item types and adjusts
  ''' the property grid on the editor's form.
  ''' </summary>
  Public Class ToolbarObjectCollectionEditor
    Inherits CollectionEditor
#Region " Constructors "

    Public Sub New(ByVal t As Type)

      MyBase.New(t)
    End Sub

#End Region

#Region " Methods "
    Protected Overrides Function CreateCollectionForm() As CollectionEditor.CollectionForm
      ' The base form is built first, so its controls exist when InitializeForm searches them.
      Dim form As CollectionEditor.CollectionForm = MyBase.CreateCollectionForm()
      InitializeForm(form)
      Return form
    End Function

    ' define here the list of items that could be added in the
    ' ToolBarObject collection.
    Protected Overrides Function CreateNewItemTypes() As System.Type()
      ' This function returns an array of possible collection item types.  
      Dim itemTypes(9) As Type
      itemTypes(0) = GetType(Web.UI.pinToolbar.Button)
      itemTypes(1) = GetType(Web.UI.pinToolbar.CheckButton)
      itemTypes(2) = GetType(Web.UI.pinToolbar.MenuButton)
      itemTypes(3) = GetType(Web.UI.pinToolbar.ColorButton)
      itemTypes(4) = GetType(Web.UI.pinToolbar.PopupButton)
      itemTypes(5) = GetType(Web.UI.pinToolbar.TextBox)
      itemTypes(6) = GetType(Web.UI.pinToolbar.Label)
      itemTypes(7) = GetType(Web.UI.pinToolbar.DropDownList)
      itemTypes(8) = GetType(Web.UI.pinToolbar.Distance)
      itemTypes(9) = GetType(Web.UI.pinToolbar.Separator)
      Return itemTypes
    End Function

    Protected Sub InitializeForm(ByVal form As CollectionEditor.CollectionForm)
      Dim ctrl As System.Windows.Forms.Control
      For Each ctrl In form.Controls
        ' Only an exact PropertyGrid matches, not a subclass, and the loop stops after the first
        ' one found.
        If ctrl.GetType Is GetType(System.Windows.Forms.PropertyGrid) Then
          InitializePropertyGrid(CType(ctrl, PropertyGrid))
          Exit For
        End If
      Next
    End Sub
    Protected Sub InitializePropertyGrid(ByVal propGrid As PropertyGrid)
      ' Turns on the help pane and the toolbar, and gives the grid the standard control background
      ' color.
      propGrid.BackColor = SystemColors.Control
      propGrid.HelpVisible = True
      propGrid.ToolbarVisible = True
    End Sub

#End Region
  End Class
End Namespace

' Edits a property in the Windows Forms property grid through a drop-down CtlPropertyPicker built
' from the SLPropertyItem being edited. EditValue stores the editor service in a field, opens the
' picker and waits. The OK and Cancel handlers only close the drop-down through that same field,
' after which EditValue reads the picker's PropertyPath as the new value. Without a context, the
' base editor returns the value unchanged.
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Design

Namespace Win.UI.SizeLib
Public Class SLPropertyUITypeEditor
    Inherits System.Drawing.Design.UITypeEditor

    Private MyEditorService As IWindowsFormsEditorService

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        If context IsNot Nothing Then

            ' Requests to show the property picker drop down in the properties window.
            MyEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), _
                                    IWindowsFormsEditorService)
            ' context.Instance must be an SLPropertyItem; anything else throws
            ' InvalidCastException here.
            Dim peditor As SLPropertyItem = CType(context.Instance, SLPropertyItem)


            Dim pPicker As New CtlPropertyPicker(peditor.PropertyType, peditor.Parent.Control, peditor.Property)
            AddHandler pPicker.OKClicked, AddressOf MyPropertyPicker_OKClicked
            AddHandler pPicker.CancelClicked, AddressOf MyPropertyPicker_CancelClicked

            MyEditorService.DropDownControl(pPicker)

            ' Return the value in the format appropriate for the data field.
            Dim pickedPath As Object = pPicker.PropertyPath
            ' PropertyPath is read before Dispose so the result is kept once the picker is gone.
            pPicker.Dispose()
            ' The base implementation returns its value argument, so this returns pickedPath.
            Return MyBase.EditValue(context, provider, pickedPath)
        End If

        Return MyBase.EditValue(context, provider, value)

    End Function

    Private Sub MyPropertyPicker_CancelClicked(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Close the drop-down list control.
        MyEditorService.CloseDropDown()

    End Sub

    Private Sub MyPropertyPicker_OKClicked(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Close the drop-down list control
        MyEditorService.CloseDropDown()

    End Sub

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function GetPaintValueSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return False
    End Function
End Class
End Namespace

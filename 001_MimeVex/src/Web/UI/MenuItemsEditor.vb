' Design-time editor that opens MenuItemsEditorForm on a Menu and reports whether the user
' accepted the changes. When the menu is sited, the edit runs inside a designer transaction named
' BuildMenu. The edit is bracketed by component-changing and component-changed notifications so
' the host marks the form dirty. The transaction commits only when the dialog returns OK and is
' cancelled otherwise.
Option Explicit On 
Option Strict On

Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Namespace Web.UI
	Friend Class MenuItemsEditor
		Inherits WindowsFormsComponentEditor


		'this function called to display our edit form
		Public Overrides Function EditComponent(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal component As Object, ByVal owner As IWin32Window) As Boolean
			Dim menu As Menu = DirectCast(component, Menu)
			Dim service As IServiceProvider = menu.Site
			Dim changeService As IComponentChangeService = Nothing
			Dim transaction As DesignerTransaction = Nothing
			Dim committed As Boolean = False
			Try
				Dim designHost As IDesignerHost
				' An unsited menu gets no transaction and no notifications, but the dialog still
				' opens.
				If Not (service Is Nothing) Then
					designHost = DirectCast(service.GetService(GetType(IDesignerHost)), IDesignerHost)
					transaction = designHost.CreateTransaction("BuildMenu")
					changeService = _
					 DirectCast(service.GetService(GetType(IComponentChangeService))  _
					 , IComponentChangeService)
					If Not (changeService Is Nothing) Then
						Try
							changeService.OnComponentChanging(component, _
							 Nothing)
						Catch ex As CheckoutException
							' A cancelled checkout returns False before the dialog opens, and the
							' outer Finally then cancels the transaction.
							If ex Is CheckoutException.Canceled Then
								Return False
							End If
							Throw ex
						End Try
					End If
				End If
				Try
					'use a custom, interactively designed form to edit the 
					'collection.
					Using dlg As New MenuItemsEditorForm(menu)
						If dlg.ShowDialog(owner) = DialogResult.OK Then
							committed = True
						End If
					End Using
				Finally

					'Since we directly manipulate our control collection, 
					'we need to fire a ChangeService event to set the 
					'form dirty.
					If committed AndAlso Not (changeService Is Nothing) Then
						changeService.OnComponentChanged(menu, Nothing, Nothing, Nothing)
					End If
				End Try
			Finally
				' This runs on every exit path, including exceptions, so a created transaction is
				' always either committed or cancelled.
				If Not (transaction Is Nothing) Then
					If committed Then
						transaction.Commit()
					Else
						transaction.Cancel()
					End If
				End If
			End Try
			Return committed
		End Function
	End Class
End Namespace

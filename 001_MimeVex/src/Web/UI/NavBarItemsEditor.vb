' Lets the designer edit a NavBar's items in a modal dialog, with the edit wrapped in a designer
' transaction. When the control is sited, the change service is warned before the dialog opens and
' is told of a change only after OK. The transaction is committed after OK and canceled in every
' other case, including a canceled source-control checkout.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Security.Permissions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Namespace Web.UI
	Friend Class NavBarItemsEditor
		Inherits WindowsFormsComponentEditor

		#Region "Public Methods"

		Public Overrides Function EditComponent(context As ITypeDescriptorContext, component As Object, owner As IWin32Window) As Boolean
			Dim bar As NavBar = CType(component, NavBar)
			' An unsited NavBar gives no services, so the dialog still runs but without a
			' transaction or change notifications.
			Dim serviceProvider As IServiceProvider = bar.Site
			Dim changeService As IComponentChangeService = Nothing
			Dim transaction As DesignerTransaction = Nothing
			Dim changed As Boolean = False
			Try
				If Not (serviceProvider Is Nothing) Then
					Dim designerHost As IDesignerHost = DirectCast( _
						serviceProvider.GetService(GetType(IDesignerHost)),  _
						IDesignerHost)
					transaction = designerHost.CreateTransaction("BuildNavBar")
					changeService = CType( _
						serviceProvider.GetService( _
						GetType(IComponentChangeService)),  _
						IComponentChangeService)
					If Not (changeService Is Nothing) Then
						Try
							changeService.OnComponentChanging( component, Nothing)
						Catch ex As CheckoutException
							' A canceled checkout returns False. The outer Finally then cancels
							' the transaction because changed is still False.
							If ex Is CheckoutException.Canceled Then
								Return False
							End If
							Throw ex
						End Try
					End If
				End If
				Try
					Dim editorForm As New NavBarItemsEditorForm(bar)

					If (editorForm.ShowDialog(owner) = DialogResult.OK) Then
						changed = True
					End If
					editorForm.Dispose()
				Finally
					' Raised only after OK, so a dismissed dialog leaves the component unmarked.
					If (changed AndAlso Not (changeService Is Nothing)) Then
						changeService.OnComponentChanged( bar, Nothing, Nothing, Nothing)
					End If
				End Try
			Finally
				If Not (transaction Is Nothing) Then
					If changed Then
						transaction.Commit
					Else
						transaction.Cancel
					End If
				End If
			End Try
			Return changed
		End Function

		#End Region
	End Class
End Namespace

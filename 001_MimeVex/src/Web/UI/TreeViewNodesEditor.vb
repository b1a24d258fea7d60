' Edits a TreeView's nodes at design time by showing TreeViewNodesEditorForm inside a designer
' transaction. When the component is sited, the host's transaction and the component change
' service bracket the dialog: OnComponentChanging runs before it, OnComponentChanged runs only
' after an OK result, and the transaction is committed on OK or cancelled otherwise. Without a
' site the dialog still runs, but nothing is reported to the designer. The return value tells the
' caller whether the component changed.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Namespace Web.UI
     Class TreeViewNodesEditor
        Inherits WindowsFormsComponentEditor


        ' Methods
        Public Overrides Function EditComponent(ByVal context As ITypeDescriptorContext, ByVal component As Object, ByVal owner As IWin32Window) As Boolean
            Dim tvc As TreeView = CType(component, TreeView)
            Dim serviceProvider As IServiceProvider = tvc.Site
            Dim componentChangeService As IComponentChangeService = Nothing
            Dim transaction As DesignerTransaction = Nothing
            Dim componentChanged As Boolean = False
            Dim host As IDesignerHost = Nothing
            Try
                If (Not (serviceProvider) Is Nothing) Then
                    host = CType(serviceProvider.GetService(GetType(IDesignerHost)), IDesignerHost)
                    transaction = host.CreateTransaction("BuildTree")
                    componentChangeService = CType(serviceProvider.GetService(GetType(IComponentChangeService)), IComponentChangeService)
                    If (Not (componentChangeService) Is Nothing) Then
                        Try
                            componentChangeService.OnComponentChanging(component, Nothing)
                        Catch ex As CheckoutException
                            ' Canceled is a shared instance, so a reference test identifies a
                            ' cancelled checkout; the edit is then abandoned and the outer Finally
                            ' cancels the transaction.
                            If (ex Is CheckoutException.Canceled) Then
                                Return False
                            End If
                            Throw ex
                        End Try
                    End If
                End If
                Try
                    Dim dlg As New TreeViewNodesEditorForm(tvc)
                    If (dlg.ShowDialog(owner) = DialogResult.OK) Then
                        componentChanged = True
                    End If
                    dlg.Dispose()
                Finally
                    ' Runs before the outer Finally, so the change notification is recorded before
                    ' the transaction commits.
                    If (componentChanged AndAlso (Not (componentChangeService) Is Nothing)) Then
                        componentChangeService.OnComponentChanged(tvc, Nothing, Nothing, Nothing)
                    End If
                End Try
            Finally
                If (Not (transaction) Is Nothing) Then
                    If componentChanged Then
                        transaction.Commit()
                    Else
                        transaction.Cancel()
                    End If
                End If
            End Try
            Return componentChanged
        End Function

    End Class
End Namespace

#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Design
Imports System.Windows.Forms.Design

#End Region

Namespace Web.UI

    ''' <summary>
    ''' Allows users to edit the collection of <see cref="TabStripTab"/>
    ''' elements of a <see cref="TabStrip"/> control.
    ''' </summary>
    Class TabStripTabsEditor : Inherits WindowsFormsComponentEditor
    
        ''' <summary>
        ''' Invokes the <see cref="TabStripTabsEditorForm"/> dialog to
        ''' allow a user to edit elements of the control's <see cref="TabStripTab"/>
        ''' collection property.
        ''' </summary>
        ''' <param name="context">
        ''' A <see cref="ITypeDescriptorContext"/> that can be used to gain additional context information.
        ''' </param>
        ''' <param name="component">The component to edit.</param>
        ''' <param name="owner">
        ''' An <see cref="IWin32Window"/> that represents the owner window 
        ''' for the modal dialog box that displays the UI.
        ''' </param>
        ''' <returns><c>true</c> if the object was modified; <c>false</c> otherwise.</returns>
        Public Overloads Overrides Function EditComponent(ByVal context As ITypeDescriptorContext, ByVal component As Object, ByVal owner As IWin32Window) As Boolean

            ' Without a site the dialog still runs, but no transaction is opened and no change
            ' notifications are raised.
            Dim selectedTabStrip As TabStrip = CType(component, TabStrip)
            Dim serviceProvider As IServiceProvider = selectedTabStrip.Site
            Dim changeService As IComponentChangeService = Nothing
            Dim transaction As DesignerTransaction = Nothing
            Dim changed As Boolean = False

            Try

                If Not serviceProvider Is Nothing Then

                    Dim dh As IDesignerHost = CType(serviceProvider.GetService(GetType(IDesignerHost)), IDesignerHost)
                    ' Groups the edit into one designer transaction. The outer Finally commits it
                    ' only when the dialog returned OK and cancels it otherwise, including when an
                    ' exception escapes.
                    transaction = dh.CreateTransaction("BuildTabStrip")

                    changeService = CType(serviceProvider.GetService(GetType(IComponentChangeService)), IComponentChangeService)

                    If Not changeService Is Nothing Then

                        Try
                            ' Raised before the dialog opens, so the change service can refuse the
                            ' edit first.
                            changeService.OnComponentChanging(component, Nothing)
                        Catch exc As CheckoutException
                            ' CheckoutException.Canceled is a shared instance, so this reference
                            ' check detects a declined checkout. Returning False still passes
                            ' through the outer Finally, which cancels the transaction.
                            If exc Is CheckoutException.Canceled Then
                                Return False
                            End If
                            Throw exc
                        End Try

                    End If

                End If

                Try

                    Dim tabsEditor As TabStripTabsEditorForm = New TabStripTabsEditorForm(selectedTabStrip)

                    Dim res As DialogResult = tabsEditor.ShowDialog(owner)
                    tabsEditor.Dispose()
                    If res = DialogResult.OK Then
                        changed = True
                    End If

                Finally

                    ' Changed is raised only after OK, so a cancelled dialog reports no change.
                    If changed AndAlso Not changeService Is Nothing Then
                        changeService.OnComponentChanged(selectedTabStrip, Nothing, Nothing, Nothing)
                    End If

                End Try

            Finally

                If Not transaction Is Nothing Then

                    If changed Then
                        transaction.Commit()
                    Else
                        transaction.Cancel()
                    End If

                End If

            End Try

            Return changed

        End Function

    End Class

End Namespace

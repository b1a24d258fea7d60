Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Namespace Win.UI.SizeLib
    ''' <summary>
    ''' Binds an SLResizer dropped on a form to the form being designed and keeps its Controls
    ''' collection in step with the controls on it, so the designer serializes an entry for each.
    ''' </summary>
    Friend Class SLResizerComponentDesigner
        Inherits ComponentDesigner

        Private ChangeService As IComponentChangeService
        Private Root As Control

        Public Overrides Sub Initialize(ByVal component As IComponent)
            MyBase.Initialize(component)
            ' Without a designer host, or with a root that is not a Control, the method returns
            ' early. No handlers are attached and Root stays Nothing.
            Dim Host As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)
            If Host Is Nothing Then Return
            Root = TryCast(Host.RootComponent, Control)
            If Root Is Nothing Then Return
            ' The resizer is pointed at the designed form, and CheckControls runs once to build
            ' its entries for the controls already on it.
            CType(component, SLResizer).MainContainer = Root
            CType(component, SLResizer).CheckControls(Root)
            ChangeService = CType(GetService(GetType(IComponentChangeService)), IComponentChangeService)
            If ChangeService IsNot Nothing Then
                ' Every component added or removed triggers a fresh CheckControls over the whole
                ' root, not just the affected control.
                AddHandler ChangeService.ComponentAdded, AddressOf ComponentChanged
                AddHandler ChangeService.ComponentRemoved, AddressOf ComponentChanged
            End If
        End Sub

        Private Sub ComponentChanged(ByVal sender As Object, ByVal e As ComponentEventArgs)
            CType(Component, SLResizer).CheckControls(Root)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Handlers are removed only if they were attached, so a disposed designer stops
            ' receiving change events.
            If disposing AndAlso ChangeService IsNot Nothing Then
                RemoveHandler ChangeService.ComponentAdded, AddressOf ComponentChanged
                RemoveHandler ChangeService.ComponentRemoved, AddressOf ComponentChanged
                ChangeService = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

' Carries no data; its Friend constructor limits creation to this assembly.
Namespace Web.UI.XGrid.Components.Grid
    Public Class GridSaveEventArgs
        Friend Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace

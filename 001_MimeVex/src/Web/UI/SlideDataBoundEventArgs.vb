' Carries a slide and its data item to handlers raised during data binding.
Imports System.ComponentModel

Namespace Web.UI
    <ToolboxItem(False)> _
    Public Class SlideDataBoundEventArgs
        Inherits EventArgs

        Public Slide As Slide

        Public DataItem As Object

    End Class

End Namespace

' Defines an exception type that carries only a message string.
Namespace Web.UI.BusyBox

    Public Class BusyBoxDotNetSettingsException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace

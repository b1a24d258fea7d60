' Wraps a client command: the name is read from the "command" key of the parameters JSON, and the
' separate data JSON is stored unchanged for handlers.
Imports MimeVex.Web.UI.DayPilot.Json

Namespace Web.UI.DayPilot.Events
    Public Class CommandEventArgs
        Inherits DayPilotEventArgs
        Private command_Renamed As String

        Friend Sub New(ByVal parameters As JsonData, ByVal data As JsonData)
            Me.data = data
            command_Renamed = CStr(parameters("command"))
        End Sub

        Public ReadOnly Property Command() As String
            Get
                Return command_Renamed
            End Get
        End Property
    End Class
End Namespace

' Holds a command type name and two hashtables, of which only Arguments is visible outside the
' assembly.
Namespace Web.UI
Public Class SchedulerCommand

    Public Type As String

    Public Arguments As New Hashtable

    Friend Properties As New Hashtable

End Class
End Namespace

' Private value, column span and inner HTML for one rendered column header.
Namespace Web.UI.DayPilot.Rendering
Friend Class ColumnHeader
    ' resource value
    Private value As String

    Private colSpan As Integer
    Private innerHTML As String
End Class
End Namespace 'DayPilot.Rendering

Namespace Web.UI
    ''' <summary>
    ''' Shared helpers of the web controls.
    ''' </summary>
    Public Class Utils
        ''' <summary>
        ''' Nothing, "" or a text that is not "True"/"False" gives the default.
        ''' </summary>
        Public Shared Function ParseBool(ByVal s As String, ByVal defaultValue As Boolean) As Boolean
            Dim result As Boolean
            If Boolean.TryParse(s, result) Then Return result
            Return defaultValue
        End Function

        ''' <summary>
        ''' A script expression for the date: new Date(y, m-1, d, h, mi, s) (script months start at 0).
        ''' </summary>
        Public Shared Function ConvertDateTimeToJsDate(ByVal d As Date) As String
            Return "new Date(" & d.Year & ", " & (d.Month - 1) & ", " & d.Day & ", " & d.Hour & ", " & d.Minute & ", " & d.Second & ")"
        End Function
    End Class
End Namespace

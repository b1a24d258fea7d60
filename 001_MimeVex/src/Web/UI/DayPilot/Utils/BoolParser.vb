Namespace Web.UI.DayPilot.Utils
    ''' <summary>
    ''' Reads a posted flag: "true" (any case) or "1" is True, anything else False.
    ''' </summary>
    Friend Class BoolParser
        Friend Shared Function Parse(ByVal s As String) As Boolean
            If s Is Nothing Then
                Return False
            End If
            Return String.Equals(s, "true", StringComparison.OrdinalIgnoreCase) OrElse s = "1"
        End Function
    End Class
End Namespace

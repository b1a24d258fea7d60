' Formats an hour for a 12- or 24-hour clock through a composite format string, where {0} is the
' hour and {1} is the AM/PM marker (empty on a 24-hour clock).
Imports MimeVex.Web.UI.DayPilot.Enums

Namespace Web.UI.DayPilot.Utils
Public Class TimeFormatter

    Public Shared Function GetHour(ByVal time As DateTime, ByVal clock As TimeFormat, ByVal format As String) As String
        Return GetHour(time.Hour, clock, format)
	End Function

	Public Shared Function GetHour(ByVal hour As Integer, ByVal clock As TimeFormat, ByVal format As String) As String
        ' AM is decided before the 12-hour wrap, so hours 0-11 are AM; for example 13 becomes 1 PM
        ' and 0 becomes 12 AM, and the default format gives "1 PM".
        Dim am As Boolean = hour \ 12 = 0
        If (clock = TimeFormat.Clock12Hours) Then
            hour = hour Mod 12
            If (hour = 0) Then
                hour = 12
            End If
        End If

		Dim ampm As String = String.Empty
        If (clock = TimeFormat.Clock12Hours) Then
            If (am = True) Then
                ampm = "AM"
            Else
                ampm = "PM"
            End If
        End If

        If String.IsNullOrEmpty(format) Then
            format = "{0} {1}"
        End If

        Return String.Format(format, hour, ampm)
	End Function

End Class
End Namespace 'DayPilot.Utils

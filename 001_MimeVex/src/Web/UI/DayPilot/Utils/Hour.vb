' Resolves TimeFormat.Auto to a concrete clock, while any explicit value passes through. For Auto,
' a current-culture AM designator of exactly 'AM' means 12-hour; anything else means 24-hour.
Imports MimeVex.Web.UI.DayPilot.Enums
Imports System.Threading

Namespace Web.UI.DayPilot.Utils
Public Class Hour

#Region "Time Format"
    Public Shared Function DetectTimeFormat(ByVal input As TimeFormat) As TimeFormat
        If input <> TimeFormat.Auto Then
            Return input
        End If

        If Thread.CurrentThread.CurrentCulture.DateTimeFormat.AMDesignator = "AM" Then
            Return TimeFormat.Clock12Hours
        Else
            Return TimeFormat.Clock24Hours
        End If
    End Function
#End Region

End Class
End Namespace

' Holds the data of a header click, parsed from a three-element URL-encoded string array that
' gives value, name and then date, in that order.
Imports MimeVex.Web.UI.DayPilot.Utils

Namespace Web.UI.DayPilot.Events
Public Class HeaderClickEventArgs
    Inherits DayPilotEventArgs

#Region "Protected properties"

    Private date_Renamed As DateTime
    Private val As String
    Private name_Renamed As String

#End Region

    Friend Sub New(ByVal arguments As String())
        ' A wrong element count throws ArgumentException before any field is set, so no partly
        ' filled object is returned.
        If arguments.Length <> 3 Then
            Throw New ArgumentException("Expected 3 parameters (supplied " & arguments.Length & ").")
        End If
        val = Encoder.UrlDecode(arguments(0))
        name_Renamed = Encoder.UrlDecode(arguments(1))
        ' UrlDecodeDateTime decodes and then converts with CType, which throws on text it cannot
        ' read as a date.
        date_Renamed = Encoder.UrlDecodeDateTime(arguments(2))
    End Sub

#Region "External properties"

    ''' <summary>
    ''' Represents the DateTime in a date column for header clicks.
    ''' </summary>
    Public ReadOnly Property [Date]() As DateTime
        Get
            Return Me.date_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Row name
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return name_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Row value
    ''' </summary>
    Public ReadOnly Property Value() As String
        Get
            Return val
        End Get
    End Property

#End Region

End Class
End Namespace

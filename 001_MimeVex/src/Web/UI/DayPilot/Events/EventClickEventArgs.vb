' Carries the details of a clicked calendar event, filled by one of two constructors: a
' positional, URL-encoded string array or a JSON object with named keys. Both paths set the same
' read-only values, including a tag collection that can be read by the supplied field names.
Imports MimeVex.Web.UI.DayPilot.Json
Imports MimeVex.Web.UI.DayPilot.Utils

Namespace Web.UI.DayPilot.Events
Public Class EventClickEventArgs
    Inherits DayPilotEventArgs

#Region "Protected properties"

    Private val As String
    Private tag_Renamed As TagCollection
    Private start_Renamed As DateTime
    Private end_Renamed As DateTime
    Private text_Renamed As String
    Private resourceId_Renamed As String
    Private isAllDay_Renamed As Boolean
#End Region
    ''' <summary>
    ''' Positional form, in this order: value, tag string, start, end, text, resource id and all-day
    ''' flag; each element is URL-decoded before it is converted.
    ''' </summary>
    Friend Sub New(ByVal arguments As String(), ByVal fields As String())
        If arguments.Length <> 7 Then
            Throw New ArgumentException("Expected 7 parameters (supplied " & arguments.Length & ").")
        End If
        val = Encoder.UrlDecode(arguments(0))
        ' After the first decode the tag string still holds '&'-joined, encoded items;
        ' TagCollection splits it and decodes each piece a second time, matching the nested
        ' encoding.
        tag_Renamed = New TagCollection(fields, Encoder.UrlDecode(arguments(1)))
        start_Renamed = Encoder.UrlDecodeDateTime(arguments(2))
        end_Renamed = Encoder.UrlDecodeDateTime(arguments(3))
        text_Renamed = Encoder.UrlDecode(arguments(4))
        resourceId_Renamed = Encoder.UrlDecode(arguments(5))
        isAllDay_Renamed = BoolParser.Parse(Encoder.UrlDecode(arguments(6)))
    End Sub

    ''' <summary>
    ''' JSON form reads the keys value, start, end, text, resource, isAllDay and tag, converting
    ''' them with CStr, CDate and CBool.
    ''' </summary>
    Friend Sub New(ByVal parameters As JsonData, ByVal fields As String(), ByVal data As JsonData)
        val = CStr(parameters("value"))
        start_Renamed = CDate(parameters("start"))
        end_Renamed = CDate(parameters("end"))
        text_Renamed = CStr(parameters("text"))
        resourceId_Renamed = CStr(parameters("resource"))
        isAllDay_Renamed = CBool(parameters("isAllDay"))
        ' Here tag is a JSON array whose positions line up with the field names.
        tag_Renamed = New TagCollection(fields, parameters("tag"))
        Me.data = data
    End Sub

#Region "External properties"

    ''' <summary>
    ''' Event end
    ''' </summary>
    Public ReadOnly Property [End]() As DateTime
        Get
            Return end_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Indicates that an All Day event was clicked.
    ''' </summary>
    Public ReadOnly Property IsAllDay() As Boolean
        Get
            Return isAllDay_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Resource id
    ''' </summary>
    Public ReadOnly Property ResourceId() As String
        Get
            Return resourceId_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Event start
    ''' </summary>
    Public ReadOnly Property Start() As DateTime
        Get
            Return start_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Event tags (custom key-value properties)
    ''' </summary>
    Public ReadOnly Property Tag() As TagCollection
        Get
            Return tag_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Event text
    ''' </summary>
    Public ReadOnly Property Text() As String
        Get
            Return text_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Value
    ''' </summary>
    Public ReadOnly Property Value() As String
        Get
            Return val
        End Get
    End Property
#End Region

End Class
End Namespace

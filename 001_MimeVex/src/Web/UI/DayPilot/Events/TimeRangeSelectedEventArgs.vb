' Holds the start, end and resource of a selected time range. These come from three URL-encoded
' strings, from a JSON request or from direct values. ColumnId is an obsolete alias that returns
' the same value as Resource.
Namespace Web.UI.DayPilot.Events
Public Class TimeRangeSelectedEventArgs
	Inherits DayPilotEventArgs

	Friend Sub New(ByVal arguments As String())
        ' The positional order is start, end, resource, and any count other than three throws.
        If (arguments.Length <> 3) Then
            Throw New ArgumentException("Expected 3 parameters (supplied " & arguments.Length & ").")
        End If

        _start = Utils.Encoder.UrlDecodeDateTime(arguments(0))
        _end = Utils.Encoder.UrlDecodeDateTime(arguments(1))
        _resource = Utils.Encoder.UrlDecode(arguments(2))
    End Sub

    Friend Sub New(ByVal parameters As Json.JsonData, ByVal data As Json.JsonData)
        _start = CType(parameters("start"), DateTime)
        _end = CType(parameters("end"), DateTime)
        _resource = CType(parameters("resource"), String)
        ' Only the JSON constructor sets the inherited data; the other two constructors leave it
        ' untouched.
        Me.data = data
    End Sub

    Friend Sub New(ByVal start As DateTime, ByVal [end] As DateTime, ByVal columnId As String)
        _start = start
        _end = [end]
        _resource = columnId
    End Sub

    <Obsolete("Use TimeRangeSelectedEventArgs.Resource property instead.")>
    Public ReadOnly Property ColumnId() As String
        Get
            Return _resource
        End Get
    End Property

    Private _end As DateTime
    Public ReadOnly Property [End]() As DateTime
        Get
            Return _end
        End Get
    End Property

    Private _resource As String
    Public ReadOnly Property Resource() As String
        Get
            Return _resource
        End Get
    End Property

    Private _start As DateTime
    Public ReadOnly Property Start() As DateTime
        Get
            Return _start
        End Get
    End Property
End Class
End Namespace 'DayPilot

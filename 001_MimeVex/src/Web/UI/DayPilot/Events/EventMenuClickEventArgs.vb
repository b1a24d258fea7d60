' Carries the details of a context-menu click on a calendar event and exposes each value through a
' read-only property. It is built either from eight URL-encoded positional strings or from a JSON
' request. Both constructors fill the same private fields, and only the JSON one also sets the
' inherited data.
Namespace Web.UI.DayPilot.Events
Public Class EventMenuClickEventArgs
  Inherits DayPilotEventArgs

  Friend Sub New(ByVal arguments As String(), ByVal fields As String())
    ' The positional form must hold exactly eight entries in this order: value, tag, start, end,
    ' text, resource, all-day flag, command. Any other count throws an ArgumentException that
    ' reports the count supplied.
    If (arguments.Length <> 8) Then
      Throw New ArgumentException("Expected 8 parameters (supplied " & arguments.Length & ").")
    End If
    val = Utils.Encoder.UrlDecode(arguments(0))
    ' The decoded tag string goes to TagCollection together with the field names in fields.
    _tag = New TagCollection(fields, Utils.Encoder.UrlDecode(arguments(1)))
    _start = Utils.Encoder.UrlDecodeDateTime(arguments(2))
    _end = Utils.Encoder.UrlDecodeDateTime(arguments(3))
    _text = Utils.Encoder.UrlDecode(arguments(4))
    _resourceId = Utils.Encoder.UrlDecode(arguments(5))
    _isAllDay = Utils.BoolParser.Parse(Utils.Encoder.UrlDecode(arguments(6)))
    _command = Utils.Encoder.UrlDecode(arguments(7))
  End Sub

  Friend Sub New(ByVal parameters As Json.JsonData, ByVal fields As String(), ByVal data As Json.JsonData)
    ' Event values are read from the nested "e" object, while the command is read from the top
    ' level of parameters.
    val = CType(parameters("e")("value"), String)
    _start = CType(parameters("e")("start"), DateTime)
    _end = CType(parameters("e")("end"), DateTime)
    _text = CType(parameters("e")("text"), String)
    _resourceId = CType(parameters("e")("resource"), String)
    _isAllDay = CType(parameters("e")("isAllDay"), Boolean)
    _tag = New TagCollection(fields, parameters("e")("tag"))
    Me.data = data
    _command = CType(parameters("command"), String)
  End Sub

  Private _command As String
  Public ReadOnly Property Command() As String
    Get
      Return _command
    End Get
  End Property

  Private _end As DateTime
  Public ReadOnly Property [End]() As DateTime
    Get
      Return _end
    End Get
  End Property

  Private _isAllDay As Boolean
  Public ReadOnly Property IsAllDay() As Boolean
    Get
      Return _isAllDay
    End Get
  End Property

  Private _resourceId As String
  Public ReadOnly Property ResourceId() As String
    Get
      Return _resourceId
    End Get
  End Property

  Private _start As DateTime
  Public ReadOnly Property Start() As DateTime
    Get
      Return _start
    End Get
  End Property

  Private _tag As TagCollection
  Public ReadOnly Property Tag() As TagCollection
    Get
      Return _tag
    End Get
  End Property

  Private _text As String
  Public ReadOnly Property Text() As String
    Get
      Return _text
    End Get
  End Property

  Private val As String
  Public ReadOnly Property Value() As String
    Get
      Return val
    End Get
  End Property

End Class
End Namespace 'DayPilot

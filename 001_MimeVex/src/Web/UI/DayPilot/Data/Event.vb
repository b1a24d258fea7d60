Namespace Web.UI.DayPilot.Data
    ''' <summary>
    ''' One calendar event, as EventConverter reads and writes it.
    ''' </summary>
    Public Class [Event]
        ''' <summary>
        ''' Start and end are stored as given; nothing checks that the end follows the start.
        ''' </summary>
        Private _start As Date
        Private _end As Date
        Private _value As String
        Private _text As String
        Private _resourceId As String
        Private _tag As String
        ''' <summary>
        ''' An all-day flag; Start and End are still kept exactly as passed.
        ''' </summary>
        Private _allDay As Boolean

        ''' <summary>
        ''' Every field is set once here and every property is read-only, so an Event cannot change
        ''' after construction.
        ''' </summary>
        Public Sub New(ByVal start As Date, ByVal [end] As Date, ByVal value As String, ByVal text As String, ByVal resourceId As String, ByVal tag As String, ByVal allDay As Boolean)
            _start = start
            _end = [end]
            _value = value
            _text = text
            _resourceId = resourceId
            _tag = tag
            _allDay = allDay
        End Sub

        Public ReadOnly Property Start() As Date
            Get
                Return _start
            End Get
        End Property

        Public ReadOnly Property [End]() As Date
            Get
                Return _end
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return _text
            End Get
        End Property

        Public ReadOnly Property ResourceId() As String
            Get
                Return _resourceId
            End Get
        End Property

        Public ReadOnly Property Tag() As String
            Get
                Return _tag
            End Get
        End Property

        Public ReadOnly Property AllDay() As Boolean
            Get
                Return _allDay
            End Get
        End Property
    End Class
End Namespace

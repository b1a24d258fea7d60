Namespace Web.UI.DayPilot.Mobile
    ''' <summary>
    ''' A time range, sorted by TimeBlockComparer.
    ''' </summary>
    Friend Class TimeBlock
        ''' <summary>
        ''' Nothing keeps Start before End; both setters accept any value independently.
        ''' </summary>
        Private _start As Date
        Private _end As Date

        Public Property Start() As Date
            Get
                Return _start
            End Get
            Set(ByVal value As Date)
                _start = value
            End Set
        End Property

        Public Property [End]() As Date
            Get
                Return _end
            End Get
            Set(ByVal value As Date)
                _end = value
            End Set
        End Property
    End Class
End Namespace

Namespace Web.UI.DayPilot.Events
    ''' <summary>
    ''' Per-cell render arguments. Start, End and ResourceId are filled through Friend fields and
    ''' are read-only to handlers. Handlers may change BackgroundColor and IsBusiness.
    ''' </summary>
    Public Class BeforeCellRenderEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Friend fields can be written by any code in the same assembly, so a handler in another
        ''' assembly cannot alter Start, End or ResourceId, while code in this assembly can.
        ''' </summary>
        Friend end_Renamed As Date
        Friend resourceId_Renamed As String
        Friend start_Renamed As Date
        ''' <summary>
        ''' Until something assigns them, these two hold the Visual Basic defaults, Nothing and
        ''' False.
        ''' </summary>
        Private backgroundColor_Renamed As String
        Private isBusiness_Renamed As Boolean

        ''' <summary>
        ''' The setter stores any string unchanged, including Nothing or an empty string, with no
        ''' check on its format.
        ''' </summary>
        Public Property BackgroundColor() As String
            Get
                Return backgroundColor_Renamed
            End Get
            Set(ByVal value As String)
                backgroundColor_Renamed = value
            End Set
        End Property

        Public Property IsBusiness() As Boolean
            Get
                Return isBusiness_Renamed
            End Get
            Set(ByVal value As Boolean)
                isBusiness_Renamed = value
            End Set
        End Property

        ''' <summary>
        ''' End is a Visual Basic keyword, so the name needs brackets here.
        ''' </summary>
        Public ReadOnly Property [End]() As Date
            Get
                Return end_Renamed
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing if the field was never set.
        ''' </summary>
        Public ReadOnly Property ResourceId() As String
            Get
                Return resourceId_Renamed
            End Get
        End Property

        Public ReadOnly Property Start() As Date
            Get
                Return start_Renamed
            End Get
        End Property
    End Class
End Namespace

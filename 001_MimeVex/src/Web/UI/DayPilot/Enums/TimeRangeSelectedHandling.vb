Namespace Web.UI.DayPilot.Enums
    ''' <summary>
    ''' Enums.Navigator has an enum with the same name but different members. Qualify it when both
    ''' are imported.
    ''' </summary>
    Public Enum TimeRangeSelectedHandling
        JavaScript  'js
        PostBack
        'postback
        CallBack
        Disabled    'none
        Hold        'hold
        HoldForever 'holdforever
    End Enum
End Namespace

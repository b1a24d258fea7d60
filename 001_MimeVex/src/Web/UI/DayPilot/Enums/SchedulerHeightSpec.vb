Namespace Web.UI.DayPilot.Enums
    ''' <summary>
    ''' Auto is zero here, unlike HeightSpecEnum, where Fixed is zero.
    ''' </summary>
    Public Enum SchedulerHeightSpec
        Auto            'expanding to fit all events, rows limited by RowHeight and RowMinHeight
        Fixed           'fixed height given by "Height" property and RowHeight
        Max             'max height given by "Height" property
    End Enum
End Namespace

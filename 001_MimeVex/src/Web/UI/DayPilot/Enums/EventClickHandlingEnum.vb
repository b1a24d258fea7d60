Namespace Web.UI.DayPilot.Enums
    ''' <summary>
    ''' JavaScript is zero. Select is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    Public Enum EventClickHandlingEnum
        JavaScript  'js
        PostBack 'postback
        CallBack
        Disabled    'none
        Edit        'edit (day, week, month view)
        [Select]    'select (resource view)
        Bubble      'bubble
    End Enum
End Namespace

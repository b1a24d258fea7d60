Namespace Web.UI.DayPilot.Enums
    ''' <summary>
    ''' Values match EventClickHandlingEnum up to Disabled. Bubble is five here but six there.
    ''' </summary>
    Public Enum EventRightClickHandlingEnum
        JavaScript
        'js
        PostBack 'postback
        CallBack

        Disabled    'none
        ContextMenu 'contextmenu
        Bubble      'bubble
    End Enum
End Namespace

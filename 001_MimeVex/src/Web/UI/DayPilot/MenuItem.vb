' Describes one context-menu entry. It holds the label, a tooltip, the Action taken on a click,
' and the command, script or URL with target that the action uses. ToString returns only the
' label.
Namespace Web.UI.DayPilot
Public Class MenuItem
    Public Overrides Function ToString() As String
        Return Text
    End Function

    ''' <summary>
    ''' A new item runs JavaScript unless Action is changed.
    ''' </summary>
    Private _action As MenuItemAction = MenuItemAction.JavaScript
    Public Property Action() As MenuItemAction
        Get
            Return _action
        End Get
        Set(ByVal value As MenuItemAction)
            _action = value
        End Set
    End Property

    Private _command As String
    Public Property Command() As String
        Get
            Return _command
        End Get
        Set(ByVal value As String)
            _command = value
        End Set
    End Property

    Private _javaScript As String
    Public Property JavaScript() As String
        Get
            Return _javaScript
        End Get
        Set(ByVal value As String)
            _javaScript = value
        End Set
    End Property

    Private _navigateUrl As String
    Public Property NavigateUrl() As String
        Get
            Return _navigateUrl
        End Get
        Set(ByVal value As String)
            ' Assigning Nothing stores an empty string, so NavigateUrl reads back as Nothing only
            ' if it was never assigned.
            If value Is Nothing Then
                _navigateUrl = String.Empty
            Else
                _navigateUrl = value
            End If
        End Set
    End Property

    Private _navigateUrlTarget As String
    Public Property NavigateUrlTarget() As String
        Get
            Return _navigateUrlTarget
        End Get
        Set(ByVal value As String)
            ' The same rule as NavigateUrl applies: Nothing becomes empty, but a target that was
            ' never set still reads as Nothing.
            If value Is Nothing Then
                _navigateUrlTarget = String.Empty
            Else
                _navigateUrlTarget = value
            End If
        End Set
    End Property

    Private _text As String
    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    Private _toolTip As String
    Public Property ToolTip() As String
        Get
            Return _toolTip
        End Get
        Set(ByVal value As String)
            ' ToolTip follows the same rule, whereas Text, Command and JavaScript store Nothing
            ' exactly as given.
            If value Is Nothing Then
                _toolTip = String.Empty
            Else
                _toolTip = value
            End If
        End Set
    End Property

End Class
End Namespace 'DayPilot

Namespace Web.UI
    ''' <summary>
    ''' A named value held by a KeyCollection.
    ''' </summary>
    <Serializable()> _
    Public Class Key
        ''' <summary>
        ''' Name and value are both stored as given; neither the constructor nor the setters check
        ''' them.
        ''' </summary>
        Private _name As String
        Private _value As String

        ''' <summary>
        ''' Both arguments are taken as they are, including Nothing.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal value As String)
            _name = name
            _value = value
        End Sub

        ''' <summary>
        ''' A Key's name can be changed after it is created.
        ''' </summary>
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A named group held by a GroupCollection.
    ''' </summary>
    <Serializable()> _
    Public Class Group
        Private _name As String

        ''' <summary>
        ''' Like Key, the name is stored without a check and can be replaced later through Name.
        ''' </summary>
        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Browser key codes (the keyCode of a key event).
    ''' </summary>
    Public Enum KeyCode
        ''' <summary>
        ''' The values match the numeric keyCode that browsers report, so a key event's code can be
        ''' cast to this enum directly.
        ''' </summary>
        Backspace = 8
        Tab = 9
        Enter = 13
        Shift = 16
        Control = 17
        Alt = 18
        Escape = 27
        Space = 32
        PageUp = 33
        PageDown = 34
        ''' <summary>
        ''' End is in brackets because it is a Visual Basic keyword.
        ''' </summary>
        [End] = 35
        Home = 36
        Left = 37
        Up = 38
        Right = 39
        Down = 40
        Insert = 45
        Delete = 46
        ''' <summary>
        ''' Function keys run in one sequence, F1 = 112 through F12 = 123.
        ''' </summary>
        F1 = 112
        F2 = 113
        F3 = 114
        F4 = 115
        F5 = 116
        F6 = 117
        F7 = 118
        F8 = 119
        F9 = 120
        F10 = 121
        F11 = 122
        F12 = 123
    End Enum
End Namespace

' Address holds an email and a display name, both starting as empty strings. Recipient adds a
' recipient type that defaults to To.
Namespace Mail.Message

    Public Class Address

        Private address_ As String = ""

        Private name_ As String = ""

#Region "Constructors"

        Public Sub New()
            ' Chaining with empty strings keeps both fields non-null unless a caller passes
            ' Nothing.
            MyClass.New("", "")
        End Sub

        Public Sub New(ByVal email As String)
            Me.New(email, "")
        End Sub

        ''' <summary>
        ''' The values are stored as given, with no validation or trimming.
        ''' </summary>
        Public Sub New(ByVal email As String, ByVal name As String)
            MyBase.New()
            Me.address_ = email
            Me.name_ = name
        End Sub

#End Region

#Region "Properties"

        Public Property Email() As String
            Get
                Return Me.address_
            End Get
            Set(ByVal value As String)
                Me.address_ = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return Me.name_
            End Get
            Set(ByVal value As String)
                Me.name_ = value
            End Set
        End Property

#End Region

    End Class

    Public Class Recipient
        Inherits Address

        Private type_ As RecipientType

#Region "Constructors"

        ''' <summary>
        ''' The base Address parameterless constructor runs implicitly, so email and name start
        ''' empty.
        ''' </summary>
        Public Sub New()
            Me.type_ = RecipientType.[To]
        End Sub

        ''' <summary>
        ''' Email and name go to Address and only the type is stored here.
        ''' </summary>
        Public Sub New(ByVal Email As String, ByVal Name As String, ByVal Type As RecipientType)
            MyBase.New(Email, Name)
            Me.type_ = Type
        End Sub

#End Region


#Region "Properties"

        Public Property Type() As RecipientType
            Get
                Return Me.type_
            End Get
            Set(ByVal value As RecipientType)
                Me.type_ = value
            End Set
        End Property

#End Region

    End Class

End Namespace

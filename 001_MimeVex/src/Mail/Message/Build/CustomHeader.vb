Namespace Mail.Message.Build
    ''' <summary>
    ''' Holds a header name and value exactly as given; neither is checked or encoded here, and both
    ''' can be changed after construction.
    ''' </summary>
    Public Class CustomHeader
        Private name_ As String
        Private value_ As String

        Public Sub New(ByVal Name As String, ByVal Value As String)
            name_ = Name
            value_ = Value
        End Sub

        Public Property Name() As String
            Get
                Return name_
            End Get
            Set(ByVal value As String)
                name_ = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return value_
            End Get
            Set(ByVal value As String)
                value_ = value
            End Set
        End Property
    End Class
End Namespace

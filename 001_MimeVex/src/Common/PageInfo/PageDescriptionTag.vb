Namespace Common.PageInfo

    ''' <summary>
    ''' Holds a description text and its language value as two independent strings; both start as
    ''' Nothing, and the setters store any value, including Nothing, without checks.
    ''' </summary>
    Public Class PageDescriptionTag

#Region "Private Members"
        Private _sDescription As String
        Private _sLang As String
#End Region

#Region "Public Property"
        Public Property Description As String
            Get
                Return _sDescription
            End Get
            Set(value As String)
                _sDescription = value
            End Set
        End Property

        Public Property Lang As String
            Get
                Return _sLang
            End Get
            Set(value As String)
                _sLang = value
            End Set
        End Property
#End Region

    End Class
End Namespace

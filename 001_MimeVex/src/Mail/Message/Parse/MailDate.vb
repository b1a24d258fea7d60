Namespace Mail.Message.Parse
    Public Class MailDate

        Private rfc822Date_ As String = ""
        Private timeZoneBias_ As String = ""
        Private date_ As DateTime

        ''' <summary>
        ''' Parse errors are swallowed, and the raw string is always kept.
        ''' </summary>
        Public Sub New(ByVal str As String)
            Try
                date_ = MimeVex.Mail.Message.RFC822DateParser.parse(str, timeZoneBias_)
            Catch
            End Try
            rfc822Date_ = str
        End Sub

        Public Shared Function Parse(ByVal [date] As String) As MailDate
            Return New MailDate([date])
        End Function

        Public Overrides Function ToString() As String
            Return rfc822Date_
        End Function


        ''' <summary>
        ''' DateTime.MinValue when the string could not be parsed.
        ''' </summary>
        Public ReadOnly Property [Date]() As DateTime
            Get
                Return date_
            End Get
        End Property

        Public ReadOnly Property RFC822Date() As String
            Get
                Return rfc822Date_
            End Get
        End Property

        Public ReadOnly Property TimeZoneBias() As String
            Get
                Return timeZoneBias_
            End Get
        End Property

    End Class

End Namespace

Namespace Mail.Message.Parse
    Public Class MailDate

        ''' <summary>
        ''' Holds the input string exactly as given; ToString and RFC822Date both return it.
        ''' </summary>
        Private rfc822Date_ As String = ""
        ''' <summary>
        ''' Passed to RFC822DateParser.parse along with the input and exposed through TimeZoneBias.
        ''' </summary>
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

        ''' <summary>
        ''' Wraps the constructor, so an unparseable string still returns an instance instead of
        ''' throwing.
        ''' </summary>
        Public Shared Function Parse(ByVal [date] As String) As MailDate
            Return New MailDate([date])
        End Function

        ''' <summary>
        ''' From an IMAP INTERNALDATE such as "14-Dec-2026 13:39:04 +0000".
        ''' </summary>
        Public Shared Function FromString(ByVal internalDate As String) As MailDate
            ' Turns the dashed date into spaces, e.g. "14-Dec-2026 13:39:04 +0000" gives p =
            ' {"14-Dec-2026","13:39:04","+0000"} and d = {"14","Dec","2026"}, producing "14 Dec
            ' 2026 13:39:04 +0000" for the RFC 822 parser.
            Dim p() As String = internalDate.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            ' These index errors fall outside the constructor's Try, so they are not swallowed. An
            ' empty string, or a first token with fewer than two dashes, throws here.
            Dim d() As String = p(0).Split("-"c)
            Return New MailDate(d(0) & " " & d(1) & " " & d(2) & " " & String.Join(" ", p, 1, p.Length - 1))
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

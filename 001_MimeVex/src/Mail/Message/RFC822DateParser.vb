Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Mail.Message
    ''' <summary>
    ''' The explicit numbers 0, 1 and 2 fix the values of To, CC and BCC when they are stored or
    ''' compared as integers.
    ''' </summary>
    Public Enum RecipientType
        [To] = 0
        CC = 1
        BCC = 2
    End Enum

    Friend Class RFC822DateParser
        ''' <summary>
        ''' The groups are: 1 day, 2 month (first three letters; the rest of the name is skipped), 3
        ''' year, 4 hour, 5 minute, 6 optional seconds, and 7 an optional zone such as +0200 or GMT.
        ''' A leading weekday is allowed and ignored.
        ''' </summary>
        Private Shared ReadOnly date_ As New Regex("^\s*(?:[A-Za-z]{3},?\s*)?(\d{1,2})\s+([A-Za-z]{3})[A-Za-z]*\s+(\d{2,4})\s+(\d{1,2}):(\d{2})(?::(\d{2}))?\s*([+-]\d{4}|[A-Za-z]+)?")
        Private Shared ReadOnly months_ As String() = {"jan", "feb", "mar", "apr", "may", "jun", "jul", "aug", "sep", "oct", "nov", "dec"}

        ''' <summary>
        ''' Parses an RFC 5322 date; tzBias receives the zone as written. Throws on bad input.
        ''' </summary>
        Public Shared Function parse(ByVal str As String, ByRef tzBias As String) As DateTime
            ' Parenthesized comments become spaces before matching, so Tue, 3 Jun 2008 10:00 (PST)
            ' still matches.
            Dim s As String = Regex.Replace(str, "\([^)]*\)", " ")
            Dim m As Match = date_.Match(s)
            If Not m.Success Then Throw New FormatException("Not an RFC 822 date: " & str)
            ' An unknown abbreviation gives IndexOf -1, which makes month 0 and triggers the throw
            ' below.
            Dim month As Integer = Array.IndexOf(months_, m.Groups(2).Value.ToLowerInvariant()) + 1
            If month = 0 Then Throw New FormatException("Bad month: " & str)
            Dim year As Integer = Integer.Parse(m.Groups(3).Value, CultureInfo.InvariantCulture)
            ' Two-digit years pivot at 50. For example, "07" becomes 2007 and "97" becomes 1997.
            If m.Groups(3).Value.Length <= 2 Then year += If(year < 50, 2000, 1900)
            Dim second As Integer = 0
            If m.Groups(6).Success Then second = Integer.Parse(m.Groups(6).Value, CultureInfo.InvariantCulture)
            Dim d As New DateTime(year, month, Integer.Parse(m.Groups(1).Value), Integer.Parse(m.Groups(4).Value), Integer.Parse(m.Groups(5).Value), second)
            ' The zone is not applied, so the DateTime is the local time as written. tzBias is
            ' empty when no zone is present.
            tzBias = If(m.Groups(7).Success, m.Groups(7).Value, "")
            Return d
        End Function
    End Class
End Namespace

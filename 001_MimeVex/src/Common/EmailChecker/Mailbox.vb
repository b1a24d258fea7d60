' Splits an e-mail mailbox string into a display name, a local part and a domain, and throws
' EmailCheckerException at the first part that fails. The constructor stores the text and calls
' Parse. Parse takes the name-address path when a '<' is present and the bare address-spec path
' otherwise. The name-address path peels off the display name, extracts the angle-bracket text and
' hands it to the same address-spec parser. That parser splits at the last '@' and checks each
' side separately, filling private fields exposed through read-only properties. StripComments is a
' separate shared helper that the constructor does not call.
Imports System.Text.RegularExpressions

Namespace Common.EmailChecker
    ''' <summary>
    ''' This class implements a mailbox, which may include a display name, e.g John Doe &lt;johndoe@mydomain.com&gt;, or
    ''' only the address spec itself, e.g johndoe@mydomain.com
    ''' </summary>
    Public Class Mailbox
        ''' <summary>
        ''' Stays Nothing when the input has no '&lt;', because only the name-address path assigns
        ''' it.
        ''' </summary>
        Dim m_displayName As String
        Dim m_domainName As String
        Dim m_fullAddress As String
        Dim m_localPart As String

        Public Sub New(ByVal fullAddress As String)
            EmailChecker.ShowNagDialog()
            Me.m_fullAddress = fullAddress

            Me.Parse()
        End Sub

        Private Function IsAText(ByVal text As String) As Boolean
            ' Matches any character outside the allowed set, so an empty string passes.
            ' IsDotAtomText differs only by also allowing '.', and neither checks where dots fall.
            Dim expression As New Regex("[^0-9a-zA-Z!#$%&'*+\-/=?^_`{|}~]")
            Return Not expression.Match(text).Success
        End Function

        Private Function IsDotAtomText(ByVal text As String) As Boolean
            Dim expression As New Regex("[^0-9a-zA-Z!#$%&'*+\-/=?^_`{|}~.]")
            Return Not expression.Match(text).Success
        End Function

        Private Sub Parse()
            Dim angleBracket As New Regex("<")

            ' Any '<' anywhere, even one without a matching '>', selects the name-address path.
            If angleBracket.IsMatch(Me.m_fullAddress) Then
                Me.ParseNameAddress(Me.m_fullAddress)
            Else
                Me.ParseAddressSpec(Me.m_fullAddress)
            End If
        End Sub

        Private Sub ParseAddressSpec(ByVal text As String)
            Dim expression As New Regex(".*(?=@)")
            Dim matches As Match = expression.Match(text)

            If Not matches.Success Then
                Throw New EmailCheckerException("A local part, @, and a domain were expected.")
            End If

            Me.ParseLocalPart(matches.Value)
            Me.ParseDomain(text.Substring(matches.Value.Length + 1))
        End Sub

        Private Sub ParseAngleAddress(ByVal text As String)
            Dim expression As New Regex("(?<=<).*(?=>)")
            Dim matches As Match = expression.Match(text)

            If Not matches.Success Then
                Throw New EmailCheckerException("An angle address was expected.")
            End If

            Me.ParseAddressSpec(matches.Value)
        End Sub

        Private Sub ParseDisplayName(ByVal text As String)
            If Not text Is Nothing Then
                text = text.Trim
            End If

            ' When the input begins with '<' the match is empty, and an empty string is stored
            ' here rather than Nothing.
            Me.m_displayName = text
        End Sub

        Private Sub ParseDomain(ByVal text As String)
            Dim bracket As New Regex("\[.*\]")

            If bracket.IsMatch(text) Then
                Me.ParseDomainLiteral(text)
            Else
                Me.ParseDomainName(text)
            End If
        End Sub

        Private Sub ParseDomainLiteral(ByVal text As String)
            Dim expression As New Regex(".*\[.*\].*")
            Dim matches As Match = expression.Match(text)

            If Not matches.Success Then
                Throw New EmailCheckerException("A domain literal was expected.")
            End If

            text = matches.Value

            If text Is Nothing OrElse text.Length = 0 Then
                Throw New EmailCheckerException("The domain literal is missing.")
            End If

            ' The whole matched line is stored as is, with the brackets and any text around them,
            ' and is neither trimmed nor checked for characters.
            Me.m_domainName = text
        End Sub

        Private Sub ParseDomainName(ByVal text As String)
            If Not text Is Nothing Then
                text = text.Trim
            End If

            If text Is Nothing OrElse text.Length = 0 Then
                Throw New EmailCheckerException("The domain name is missing.")
            ElseIf Not IsDotAtomText(text) Then
                Throw New EmailCheckerException("The domain name contains an invalid character.")
            End If

            Me.m_domainName = text
        End Sub

        Private Sub ParseLocalPart(ByVal text As String)
            If Not text Is Nothing Then
                text = text.Trim
            End If

            If text Is Nothing OrElse text.Length = 0 Then
                Throw New EmailCheckerException("The local part is missing.")
            ElseIf Not IsDotAtomText(text) Then
                Throw New EmailCheckerException("The local part contains an invalid character.")
            End If

            Me.m_localPart = text
        End Sub

        Private Sub ParseNameAddress(ByVal text As String)
            ' Greedy up to the last '<', so a display name containing '<' keeps everything before
            ' the final one.
            Dim expression As New Regex(".*(?=<)")
            Dim matches As Match = expression.Match(text)

            If Not matches.Success Then
                Throw New EmailCheckerException("An optional display name and an angle address were expected.")
            End If

            Me.ParseDisplayName(matches.Value)
            Me.ParseAngleAddress(text.Substring(matches.Value.Length))
        End Sub

        Public Shared Function StripComments(ByVal text As String) As String
            Dim expression As Regex

            expression = New Regex("[ \t\r\n]*\((?>[^()]+|\((?<n>)|\)(?<-n>))*(?(n)(?!))\)[ \t\r\n]*")
            text = expression.Replace(text, String.Empty)

            ' This and the next replacement trim leading and trailing spaces, tabs, CR and LF left
            ' after comment removal.
            expression = New Regex("^[ \t\r\n]*")
            text = expression.Replace(text, String.Empty)

            expression = New Regex("[ \t\r\n]*$")
            text = expression.Replace(text, String.Empty)

            Return text
        End Function

        Public ReadOnly Property DisplayName() As String
            Get
                Return Me.m_displayName
            End Get
        End Property

        Public ReadOnly Property DomainName() As String
            Get
                Return Me.m_domainName
            End Get
        End Property

        Public ReadOnly Property FullAddress() As String
            Get
                Return Me.m_fullAddress
            End Get
        End Property

        Public ReadOnly Property LocalPart() As String
            Get
                Return Me.m_localPart
            End Get
        End Property
    End Class
End Namespace

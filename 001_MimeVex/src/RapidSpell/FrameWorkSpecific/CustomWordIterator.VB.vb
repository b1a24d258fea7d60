' Wraps another SimpleTextBoundary and, when email handling is on, widens word breaks so that an
' email address counts as one word. Every other query goes straight to the wrapped iterator.
' SetText stores the text both here and in the wrapped iterator, and it must run before Following
' or Preceding while email handling is on, because both of them read that text. The email scans
' step through the wrapped iterator's own breaks and fall back to its plain answer when no address
' is found.
Namespace RapidSpell.FrameWorkSpecific

    Friend Class CustomWordIterator
        Inherits SimpleTextBoundary

        Private iterator As SimpleTextBoundary
        Private text As String
        Private treatEmailsAsWords As Boolean

        Public Sub New(ByVal iterator As SimpleTextBoundary)
            Init(iterator, False)
        End Sub

        Public Sub New(ByVal iterator As SimpleTextBoundary, ByVal treatEmailsAsWords As Boolean)
            Init(iterator, treatEmailsAsWords)
        End Sub

        Public Overrides Function Following(ByVal offset As Integer) As Integer
            If treatEmailsAsWords Then
                ' Only a letter at offset starts an email scan. An offset at or past the end, or
                ' one on a digit, space or punctuation, gets the plain break.
                If offset < text.Length Then
                    If Char.IsLetter(text.Chars(offset)) Then
                        Return followingEmailSpaceBreak(offset)
                    End If
                End If
            End If
            Return iterator.Following(offset)
        End Function

        Public Function followingEmailSpaceBreak(ByVal i As Integer) As Integer
            Dim offset As Integer = i
            Dim isAnEmailAddress As Boolean = False
            ' '@' and '.' are not whitespace, so in effect the loop runs while offset is inside
            ' the text and the character at the current break is not whitespace. It stops at the
            ' first break that lands on whitespace or at the end of the text.
            While offset + 1 <= text.Length AndAlso (((offset + 1 < text.Length AndAlso isEmailWhitespace(text.Chars(offset)) AndAlso (Not isEmailWhitespace(text.Chars(offset + 1)))) OrElse (Not Char.IsWhiteSpace(text.Chars(offset)))))
                ' An '@' counts only when a non-whitespace character follows it, so a trailing
                ' "bob@" stays a plain word.
                If text.Chars(offset) = "@"c AndAlso offset + 1 < text.Length AndAlso (Not Char.IsWhiteSpace(text.Chars(offset + 1))) Then
                    isAnEmailAddress = True
                End If
                offset = iterator.Following(offset)
            End While
            If isAnEmailAddress Then
                Return offset
            End If
            Return iterator.Following(i)
        End Function

        Public Function GetTreatEmailsAsWords() As Boolean
            Return treatEmailsAsWords
        End Function

        Private Sub Init(ByVal iterator As SimpleTextBoundary, ByVal treatEmailsAsWords As Boolean)
            Me.iterator = iterator
            Me.treatEmailsAsWords = treatEmailsAsWords
        End Sub

        ''' <summary>
        ''' Boundary tests are not email-aware; only Following and Preceding widen breaks.
        ''' </summary>
        Public Overrides Function IsBoundary(ByVal offset As Integer) As Boolean
            Return iterator.IsBoundary(offset)
        End Function

        Private Function isEmailWhitespace(ByVal c As Char) As Boolean
            Return c = "@"c OrElse c = "."c
        End Function

        Public Overrides Function Last() As Integer
            Return iterator.Last()
        End Function

        Public Overrides Function Preceding(ByVal offset As Integer) As Integer
            If treatEmailsAsWords Then
                If offset < text.Length Then
                    If Char.IsLetter(text.Chars(offset)) Then
                        Return precedingEmailSpaceBreak(offset)
                    End If
                End If
            End If
            Return iterator.Preceding(offset)
        End Function

        Public Function precedingEmailSpaceBreak(ByVal i As Integer) As Integer
            Dim offset As Integer = i
            Dim isAnEmailAddress As Boolean = False
            Dim isADomain As Boolean = False
            ' The second clause covers the first, so in effect the loop walks back while offset is
            ' strictly between 0 and the last index and neither the character at offset nor the
            ' one before it is whitespace.
            While offset > 0 AndAlso offset < text.Length - 1 AndAlso (((Not Char.IsWhiteSpace(text.Chars(offset + 1))) AndAlso isEmailWhitespace(text.Chars(offset)) AndAlso (Not isEmailWhitespace(text.Chars(offset - 1))) AndAlso (Not Char.IsWhiteSpace(text.Chars(offset - 1)))) OrElse ((Not Char.IsWhiteSpace(text.Chars(offset))) AndAlso ((Not Char.IsWhiteSpace(text.Chars(offset - 1))) OrElse isEmailWhitespace(text.Chars(offset - 1)))))
                If text.Chars(offset) = "@"c AndAlso (Not Char.IsWhiteSpace(text.Chars(offset - 1))) Then
                    isAnEmailAddress = True
                End If
                ' A '.' with non-whitespace on both sides marks a possible domain, which the
                ' forward check below confirms or rejects.
                If text.Chars(offset) = "."c AndAlso ((Not Char.IsWhiteSpace(text.Chars(offset - 1))) AndAlso (Not Char.IsWhiteSpace(text.Chars(offset + 1)))) Then
                    isADomain = True
                End If
                offset = iterator.Preceding(offset)
            End While
            ' With an '@' seen, the break where the walk stopped is the start of the address.
            If isAnEmailAddress Then
                Return offset
            ElseIf isADomain AndAlso followingEmailSpaceBreak(offset) > i Then
                ' When only a domain was seen, the '@' may lie ahead of i. A forward scan from the
                ' start of the run that ends past i found the address, which starts where this
                ' scan stopped. Without an address it stops at the first ordinary break, which is
                ' not past i, and the ordinary break below is taken instead.
                Return offset
            End If
            Return iterator.Preceding(i)
        End Function

        Public Overrides Sub SetText(ByVal t As String)
            Me.text = t
            iterator.SetText(t)
        End Sub

        Public Sub SetTreatEmailsAsWords(ByVal v As Boolean)
            treatEmailsAsWords = v
        End Sub
    End Class
End Namespace

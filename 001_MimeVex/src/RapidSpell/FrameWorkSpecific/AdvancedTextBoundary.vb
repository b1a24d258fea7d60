Namespace RapidSpell.FrameWorkSpecific

    ''' <summary>
    ''' The V2 parser: as SimpleTextBoundary, and an apostrophe between two letters (don't, it's)
    ''' or a hyphen between two letters or digits (fast-car, 7-11) also joins a word.
    ''' </summary>
    Public Class AdvancedTextBoundary
        Inherits SimpleTextBoundary

        Public Sub New()
        End Sub

        Protected Overrides Function IsJoined(ByVal t As String, ByVal i As Integer) As Boolean
            If MyBase.IsJoined(t, i) Then Return True
            If IsJoiner(t.Chars(i)) Then
                Return i + 1 < t.Length AndAlso JoinsAround(t.Chars(i), t.Chars(i - 1), t.Chars(i + 1))
            End If
            If IsJoiner(t.Chars(i - 1)) Then
                Return i >= 2 AndAlso JoinsAround(t.Chars(i - 1), t.Chars(i - 2), t.Chars(i))
            End If
            Return False
        End Function

        Private Shared Function IsJoiner(ByVal c As Char) As Boolean
            Return c = "'"c OrElse c = ChrW(&H2019) OrElse c = "-"c
        End Function

        Private Shared Function JoinsAround(ByVal joiner As Char, ByVal before As Char, ByVal after As Char) As Boolean
            If joiner = "-"c Then Return Char.IsLetterOrDigit(before) AndAlso Char.IsLetterOrDigit(after)
            Return Char.IsLetter(before) AndAlso Char.IsLetter(after)
        End Function
    End Class
End Namespace

' Pairs a candidate word with an integer score, and provides shared lookups that scan an ArrayList
' of Suggestion objects for an entry whose Word matches.
Namespace RapidSpell

    Public Class Suggestion

        Public Sub New(ByVal word As String, ByVal score As Integer)
            MyClass._word = word
            MyClass._score = score
        End Sub

        Private _score As Integer

        Private _word As String

        ''' <summary>
        ''' Linear scan that compares only Word, so entries with the same word but different scores
        ''' count as a match. A Nothing list returns False. Every element must be a Suggestion, or
        ''' DirectCast throws.
        ''' </summary>
        Public Shared Function Contains(ByVal list As ArrayList, ByVal suggestion As Suggestion) As Boolean
            If Not (list Is Nothing) Then
                Dim i As Integer
                For i = 0 To list.Count - 1
                    If DirectCast(list(i), Suggestion).Word = suggestion.Word Then
                        Return True
                    End If
                Next i
            End If
            Return False
        End Function

        ''' <summary>
        ''' Same scan, keyed by a plain string. VB string equality treats Nothing and an empty
        ''' string as equal here.
        ''' </summary>
        Public Shared Function Contains(ByVal list As ArrayList, ByVal suggestion As String) As Boolean
            If Not (list Is Nothing) Then
                Dim i As Integer
                For i = 0 To list.Count - 1
                    If DirectCast(list(i), Suggestion).Word = suggestion Then
                        Return True
                    End If
                Next i
            End If

            Return False
        End Function

        Public Overridable Property Score() As Integer
            Get
                Return _score
            End Get
            Set(ByVal Value As Integer)
                _score = Value
            End Set
        End Property

        Public Overridable Property Word() As String
            Get
                Return _word
            End Get
            Set(ByVal Value As String)
                _word = Value
            End Set
        End Property

    End Class

End Namespace

' Carries the details of one word change to event handlers. It holds the word before, the word
' after and an Integer index, all fixed at construction and exposed only through read-only
' properties.
Imports System
Namespace RapidSpell.Event
    Public Class ChangeWordEventArgs
        Inherits EventArgs

        Private _index As Integer
        Private _newWord As String
        Private _oldWord As String

        ''' <summary>
        ''' Arguments arrive old word first, then new word, then index.
        ''' </summary>
        Public Sub New(ByVal oldWord As String, ByVal newWord As String, ByVal index As Integer)
            _oldWord = oldWord
            _newWord = newWord
            _index = index
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return _index
            End Get
        End Property
        Public ReadOnly Property NewWord() As String
            Get
                Return _newWord
            End Get
        End Property
        Public ReadOnly Property OldWord() As String
            Get
                Return _oldWord
            End Get
        End Property

    End Class
End Namespace

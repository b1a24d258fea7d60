Namespace RapidSpell.FrameWorkSpecific

    ''' <summary>
    ''' Word boundaries of a text: a run of letters and digits is one word, every other character
    ''' stands alone. Following and Preceding give the next and previous boundary of an offset.
    ''' </summary>
    Public Class SimpleTextBoundary

        Private _text As String = ""
        Private bounds As New List(Of Integer)

        Public Sub New()
        End Sub

        Public Overridable Sub SetText(ByVal t As String)
            If t Is Nothing Then t = ""
            _text = t
            bounds.Clear()
            bounds.Add(0)
            For i As Integer = 1 To t.Length - 1
                If Not IsJoined(t, i) Then bounds.Add(i)
            Next
            If t.Length > 0 Then bounds.Add(t.Length)
        End Sub

        ''' <summary>
        ''' True when the characters at i - 1 and i belong to one word.
        ''' </summary>
        Protected Overridable Function IsJoined(ByVal t As String, ByVal i As Integer) As Boolean
            Return Char.IsLetterOrDigit(t.Chars(i - 1)) AndAlso Char.IsLetterOrDigit(t.Chars(i))
        End Function

        Public Overridable Function Following(ByVal offset As Integer) As Integer
            For Each b As Integer In bounds
                If b > offset Then Return b
            Next
            Return _text.Length
        End Function

        Public Overridable Function Preceding(ByVal offset As Integer) As Integer
            For i As Integer = bounds.Count - 1 To 0 Step -1
                If bounds(i) < offset Then Return bounds(i)
            Next
            Return 0
        End Function

        Public Overridable Function IsBoundary(ByVal offset As Integer) As Boolean
            Return bounds.BinarySearch(offset) >= 0
        End Function

        Public Overridable Function Last() As Integer
            Return _text.Length
        End Function
    End Class
End Namespace

' Splits the text of a mail "Received" trace header into its from, by, via, with, id and for
' clauses and its trailing date, keeping each as read-only text and the date as a MailDate. Parse
' walks the trimmed string once and looks for clause keywords. Each time a keyword is found, the
' text gathered since the previous keyword is handed to SetItem, which trims it and stores it in
' the field picked by the RecievedItem flag.
Namespace Mail.Message.Parse

Public Class Timestamp
    Private by_ As String
    Private datetime_ As MailDate
    Private for_ As String
    Private from_ As String
    Private id_ As String
    Private via_ As String
    Private with_ As String

    Friend Shared Function Parse(ByVal str As String) As Timestamp
        Dim result As New Timestamp
        Try
            ' An empty trim-character array makes TrimStart strip leading whitespace, so a keyword
            ' at the very start is found at offset 0.
            Dim strTemp As String = str.TrimStart(New Char() {})
            str = strTemp
            Dim length As Integer = str.Length
            Dim iPosFrom As Integer = 0
            Dim iType As RecievedItem = RecievedItem.None
            Dim indexChar As Integer
            ' Tracing "from a by b; Tue": "from " at 0 sets iPosFrom 4. "by " at 7 stores " a " as
            ' "a" and sets iPosFrom 9. ";" at 11 stores " b" as "b" and sets iPosFrom 13. After
            ' the loop, "Tue" goes to the date.
            For indexChar = 0 To length - 1
                ' Matching is case-sensitive and can happen at any offset. Text before the first
                ' keyword is dropped because iType is still None. A keyword that appears twice
                ' overwrites the earlier value.
                If strTemp.Substring(indexChar).StartsWith("from ") Then
                    iType = RecievedItem.from
                    ' This lands on the keyword's trailing space, so the later checks in this pass
                    ' cannot match the same word again, and Next then steps past the space. The
                    ' space kept at iPosFrom is removed by Trim in SetItem.
                    indexChar += 4
                    iPosFrom = indexChar
                End If

                If strTemp.Substring(indexChar).StartsWith("by ") Then
                    If iType <> RecievedItem.None Then
                        result.SetItem(str, iPosFrom, indexChar - iPosFrom, iType)
                    End If
                    iType = RecievedItem.by
                    indexChar += 2
                    iPosFrom = indexChar
                End If

                If strTemp.Substring(indexChar).StartsWith("via ") Then
                    If iType <> RecievedItem.None Then
                        result.SetItem(str, iPosFrom, indexChar - iPosFrom, iType)
                    End If
                    iType = RecievedItem.via
                    indexChar += 3
                    iPosFrom = indexChar
                End If

                If strTemp.Substring(indexChar).StartsWith("with ") Then
                    If iType <> RecievedItem.None Then
                        result.SetItem(str, iPosFrom, indexChar - iPosFrom, iType)
                    End If
                    iType = RecievedItem.[with]
                    indexChar += 4
                    iPosFrom = indexChar
                End If

                If strTemp.Substring(indexChar).StartsWith("id ") Then
                    If iType <> RecievedItem.None Then
                        result.SetItem(str, iPosFrom, indexChar - iPosFrom, iType)
                    End If
                    iType = RecievedItem.id
                    indexChar += 2
                    iPosFrom = indexChar
                End If

                If strTemp.Substring(indexChar).StartsWith("for ") Then
                    If iType <> RecievedItem.None Then
                        result.SetItem(str, iPosFrom, indexChar - iPosFrom, iType)
                    End If
                    iType = RecievedItem.forwhom
                    indexChar += 3
                    iPosFrom = indexChar
                End If

                If strTemp.Substring(indexChar).StartsWith(";") Then
                    If iType <> RecievedItem.None Then
                        result.SetItem(str, iPosFrom, indexChar - iPosFrom, iType)
                    End If
                    iType = Timestamp.RecievedItem.time
                    ' This skips the semicolon and the character after it, so the date text starts
                    ' two characters later.
                    indexChar += 2
                    iPosFrom = indexChar
                End If
            Next

            ' The last clause has no keyword after it, so it runs to the end of the string. It is
            ' stored only when at least one character remains.
            If iType <> RecievedItem.None Then
                If length - iPosFrom > 0 Then
                    result.SetItem(str, iPosFrom, length - iPosFrom, iType)
                End If
            End If
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Only the field that matches flag is assigned. The None flag assigns nothing, and the time
    ''' flag hands the trimmed text to MailDate.Parse.
    ''' </summary>
    Friend Sub SetItem(ByVal str As String, ByVal from As Integer, ByVal length As Integer, ByVal flag As RecievedItem)
        If flag = RecievedItem.by Then
            by_ = str.Substring(from, length).Trim
        End If

        If flag = RecievedItem.forwhom Then
            for_ = str.Substring(from, length).Trim
        End If

        If flag = RecievedItem.from Then
            from_ = str.Substring(from, length).Trim
        End If

        If flag = RecievedItem.id Then
            id_ = str.Substring(from, length).Trim
        End If

        If flag = RecievedItem.via Then
            via_ = str.Substring(from, length).Trim
        End If

        If flag = RecievedItem.[with] Then
            with_ = str.Substring(from, length).Trim
        End If

        If flag = RecievedItem.time Then
            datetime_ = MailDate.Parse(str.Substring(from, length).Trim)
        End If
    End Sub

    Public ReadOnly Property [By]() As String
        Get
            Return by_
        End Get
    End Property

    Public ReadOnly Property [DateTime]() As MailDate
        Get
            Return datetime_
        End Get
    End Property

    Public ReadOnly Property [For]() As String
        Get
            Return for_
        End Get
    End Property

    Public ReadOnly Property [From]() As String
        Get
            Return from_
        End Get
    End Property

    Public ReadOnly Property ID() As String
        Get
            Return id_
        End Get
    End Property

    Public ReadOnly Property Via() As String
        Get
            Return via_
        End Get
    End Property

    Public ReadOnly Property [With]() As String
        Get
            Return with_
        End Get
    End Property

    ''' <summary>
    ''' The forwhom member feeds the For property. The time member is chosen by ";", not by a word.
    ''' </summary>
    Friend Enum RecievedItem
        None = 0
        from = 1
        by = 2
        via = 3
        [with] = 4
        id = 5
        forwhom = 6
        time = 7
    End Enum
End Class

End Namespace

Namespace Mail.Imap
    ''' <summary>
    ''' Envelope, flags, size and selected header fields of one message, as FETCH returns them.
    ''' </summary>
    Public Class Envelope
        Private m_Date As Message.Parse.MailDate
        Private m_InternalDate As Message.Parse.MailDate
        Private m_Subject As String
        Private m_InReplyTo As String
        Private m_MessageID As String
        ''' <summary>
        ''' Raw header text that GetHeaderField parses again on each call.
        ''' </summary>
        Private m_Header As String
        Private m_Priority As String
        Private m_From As AddressCollection
        Private m_Sender As AddressCollection
        Private m_ReplyTo As AddressCollection
        Private m_To As AddressCollection
        Private m_CC As AddressCollection
        Private m_BCC As AddressCollection
        Private m_MessageNumber As Integer
        Private m_Size As Integer
        Private m_UniqueID As UInteger
        ''' <summary>
        ''' A combination of FlagValues bits, for example Seen Or Deleted is 9.
        ''' </summary>
        Private m_Flags As FlagValues

        ''' <summary>
        ''' Setters here and below are Friend, so only code in this assembly fills an Envelope; to
        ''' other callers it is read-only.
        ''' </summary>
        Public Property [Date]() As Message.Parse.MailDate
            Get
                Return m_Date
            End Get
            Friend Set(ByVal value As Message.Parse.MailDate)
                m_Date = value
            End Set
        End Property

        Public Property InternalDate() As Message.Parse.MailDate
            Get
                Return m_InternalDate
            End Get
            Friend Set(ByVal value As Message.Parse.MailDate)
                m_InternalDate = value
            End Set
        End Property

        Public Property Subject() As String
            Get
                Return m_Subject
            End Get
            Friend Set(ByVal value As String)
                m_Subject = value
            End Set
        End Property

        Public Property InReplyTo() As String
            Get
                Return m_InReplyTo
            End Get
            Friend Set(ByVal value As String)
                m_InReplyTo = value
            End Set
        End Property

        Public Property MessageID() As String
            Get
                Return m_MessageID
            End Get
            Friend Set(ByVal value As String)
                m_MessageID = value
            End Set
        End Property

        Public Property Header() As String
            Get
                Return m_Header
            End Get
            Friend Set(ByVal value As String)
                m_Header = value
            End Set
        End Property

        Public Property Priority() As String
            Get
                Return m_Priority
            End Get
            Friend Set(ByVal value As String)
                m_Priority = value
            End Set
        End Property

        Public Property From() As AddressCollection
            Get
                Return m_From
            End Get
            Friend Set(ByVal value As AddressCollection)
                m_From = value
            End Set
        End Property

        Public Property Sender() As AddressCollection
            Get
                Return m_Sender
            End Get
            Friend Set(ByVal value As AddressCollection)
                m_Sender = value
            End Set
        End Property

        Public Property ReplyTo() As AddressCollection
            Get
                Return m_ReplyTo
            End Get
            Friend Set(ByVal value As AddressCollection)
                m_ReplyTo = value
            End Set
        End Property

        Public Property [To]() As AddressCollection
            Get
                Return m_To
            End Get
            Friend Set(ByVal value As AddressCollection)
                m_To = value
            End Set
        End Property

        Public Property CC() As AddressCollection
            Get
                Return m_CC
            End Get
            Friend Set(ByVal value As AddressCollection)
                m_CC = value
            End Set
        End Property

        Public Property BCC() As AddressCollection
            Get
                Return m_BCC
            End Get
            Friend Set(ByVal value As AddressCollection)
                m_BCC = value
            End Set
        End Property

        Public Property MessageNumber() As Integer
            Get
                Return m_MessageNumber
            End Get
            Friend Set(ByVal value As Integer)
                m_MessageNumber = value
            End Set
        End Property

        Public Property Size() As Integer
            Get
                Return m_Size
            End Get
            Friend Set(ByVal value As Integer)
                m_Size = value
            End Set
        End Property

        Public Property UniqueID() As UInteger
            Get
                Return m_UniqueID
            End Get
            Friend Set(ByVal value As UInteger)
                m_UniqueID = value
            End Set
        End Property

        Public Property Flags() As FlagValues
            Get
                Return m_Flags
            End Get
            Friend Set(ByVal value As FlagValues)
                m_Flags = value
            End Set
        End Property

        ''' <summary>
        ''' Values of the named field in Header, ignoring case; Nothing when it is absent.
        ''' </summary>
        Public Function GetHeaderField(ByVal name As String) As String()
            ' Nothing, never an empty array, both when Header is unset and, below, when no field
            ' matches.
            If m_Header Is Nothing Then Return Nothing
            Dim values As New List(Of String)
            Dim current As String = Nothing
            ' CRLF is reduced to LF before splitting so either line ending works; a stray CR stays
            ' in the line, but Trim removes it from values.
            For Each line As String In m_Header.Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
                ' A line starting with space or tab continues the previous field; it is trimmed
                ' and joined with one space, or dropped when that field is not the one asked for.
                If line.Length > 0 AndAlso (line.Chars(0) = " "c OrElse line.Chars(0) = ControlChars.Tab) Then
                    If current IsNot Nothing Then current &= " " & line.Trim()
                    Continue For
                End If
                ' Every line that is not a continuation closes the field in progress, including a
                ' blank line or one without a colon.
                If current IsNot Nothing Then values.Add(current)
                current = Nothing
                Dim colon As Integer = line.IndexOf(":"c)
                ' colon > 0 skips lines with no colon or a leading one; the name part is trimmed,
                ' so "Subject :" still matches "subject".
                If colon > 0 AndAlso String.Equals(line.Substring(0, colon).Trim(), name, StringComparison.OrdinalIgnoreCase) Then
                    ' Example for "received" over "Received: a", " b", "X: y", "Received: c":
                    ' current becomes "a", then "a b", which "X: y" adds; "c" follows, giving {"a
                    ' b", "c"}.
                    current = line.Substring(colon + 1).Trim()
                End If
            Next
            ' The last field has no following line to close it, so it is added here.
            If current IsNot Nothing Then values.Add(current)
            If values.Count = 0 Then Return Nothing
            Return values.ToArray()
        End Function
    End Class
End Namespace

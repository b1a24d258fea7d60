' Builds and parses raw DNS messages in a byte buffer for the email validator. pack writes the
' 12-byte header, then the questions, answers, authorities and additionals, using helpers that
' advance pos and either grow the buffer or refuse to, depending on limit. unpack reads received
' bytes: it decodes the header, checks the query and response codes, and walks the sections, with
' uncompress resolving compressed names. length is set only by pack or unpack, so getData is
' meaningful only after one of them has run.
Imports MimeVex.Common.EmailValidator.Exception
Imports System
Imports System.Collections
Imports System.Text

Namespace Common.EmailValidator.Dns
Friend Class Message

    ''' <summary>
    ''' 512 bytes: the starting buffer size and the step that extend grows by.
    ''' </summary>
    Private Shared DEFAULT_SIZE As Integer = &H200
    Private additionalCount As Integer
    Private additionals As ArrayList
    Private answerCount As Integer
    Private answers As ArrayList

    Private authoritative As Boolean
    Private authorities As ArrayList
    Private authorityCount As Integer

    Private data() As Byte
    Private id As Integer
    Private length As Integer
    ''' <summary>
    ''' When limit is positive, packBytes refuses to write past size instead of growing the buffer.
    ''' </summary>
    Private limit As Integer
    ''' <summary>
    ''' The current read or write offset into data. It is set to 12 after the header, moved by every
    ''' pack helper and unpack reader, and becomes -1 after uncompress fails.
    ''' </summary>
    Private pos As Integer
    Private queryCode As Integer
    Private questionCount As Integer
    Private questions As ArrayList
    Private recursionAvailable As Boolean
    Private recursionDesired As Boolean
    Private response As Boolean
    Private responseCode As Integer
    Private size As Integer
    ''' <summary>
    ''' Four-byte scratch space reused by packByte, packShort and packInt. Its bytes are copied into
    ''' data before each of them returns.
    ''' </summary>
    Private temp(3) As Byte

    Private truncated As Boolean

    Private Sub New()
        Me.questions = New ArrayList
        Me.answers = New ArrayList
        Me.authorities = New ArrayList
        Me.additionals = New ArrayList
    End Sub

    ''' <summary>
    ''' Starts a reply to query: copies its id, opcode and RD, marks the message as a response, and
    ''' fixes the buffer at 512 bytes with limit set so packing cannot grow it. Nothing is packed
    ''' yet; answers are added and pack must be called before getData.
    ''' </summary>
    Public Sub New(ByVal query As Message)
        Me.New()
        Me.id = query.id
        Me.response = True
        Me.queryCode = query.queryCode
        Me.recursionDesired = query.recursionDesired
        Me.recursionAvailable = False
        Me.data = New Byte(DEFAULT_SIZE - 1) {}
        Me.pos = 0
        Me.size = DEFAULT_SIZE
        Me.limit = DEFAULT_SIZE
    End Sub

    ''' <summary>
    ''' Parses received bytes in place. data is the caller's array, not a copy, and len bounds every
    ''' read. unpack can throw DnsException for an opcode above 2 or a response code above 5.
    ''' </summary>
    Public Sub New(ByVal bytes() As Byte, ByVal len As Integer)
        Me.New()
        Me.data = bytes
        Me.length = len
        Me.unpack()
    End Sub

    ''' <summary>
    ''' Builds a one-question query with RD set and packs it at once, so getData is ready
    ''' immediately. With id 4660, the header bytes are 12 34 01 00 00 01 00 00 00 00 00 00.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal name As String, ByVal type As Integer, ByVal cls As Integer)
        Me.New()
        Me.id = id
        Me.response = False
        Me.queryCode = 0
        Me.recursionDesired = True
        Me.questionCount = 1
        Dim question As Question = New Question(name, type, cls)
        Me.questions.Add(question)
        Me.data = New Byte(DEFAULT_SIZE - 1) {}
        Me.pos = 0
        Me.size = DEFAULT_SIZE
        Me.limit = Me.limit
        Me.pack()
    End Sub

    ''' <summary>
    ''' The add methods keep each count in step with its list. pack loops over questions by
    ''' questionCount and writes every header count from these fields, so list items added without
    ''' these methods are left out or miscounted.
    ''' </summary>
    Public Sub addAnswer(ByVal resource As Resource)
        Me.answers.Add(resource)
        Me.answerCount += 1
    End Sub

    Public Sub addQuestion(ByVal question As Question)
        Me.questions.Add(question)
        Me.questionCount += 1
    End Sub

    Public Shared Function ClassToString(ByVal cls As Integer) As String
        Select Case cls
            Case 1
                Return "IN"
            Case 2
                Return "CS"
            Case 3
                Return "CH"
            Case 4
                Return "HS"
            Case 255
                Return "ANY"
            Case Else
                Return ("UNKNOWN: " & cls)
        End Select
    End Function

    ''' <summary>
    ''' Copies len bytes one at a time from f starting at fi into t starting at ti. There are no
    ''' range checks beyond the arrays' own.
    ''' </summary>
    Private Shared Sub copyBytes(ByVal f() As Byte, ByVal fi As Integer, ByVal t() As Byte, ByVal ti As Integer, ByVal len As Integer)
        Dim j As Integer
        For j = 0 To len - 1
            t(ti) = f(fi)
            ti += 1
            fi += 1
        Next j

    End Sub

    ''' <summary>
    ''' Grows data by 512 bytes and copies the first size bytes across; each call adds exactly one
    ''' step.
    ''' </summary>
    Private Sub extend()
        Dim newdata(size + DEFAULT_SIZE - 1) As Byte

        Message.copyBytes(Me.data, 0, newdata, 0, Me.size)
        Me.data = newdata
        Me.size += DEFAULT_SIZE
    End Sub

    Public Function getAdditionalCount() As Integer
        Return Me.additionalCount
    End Function

    Public Function getAdditionals() As ArrayList
        Return Me.additionals
    End Function

    Public Function getAnswerCount() As Integer
        Return Me.answerCount
    End Function

    Public Function getAnswers() As ArrayList
        Return Me.answers
    End Function

    Public Function getAuthorities() As ArrayList
        Return Me.authorities
    End Function

    Public Function getAuthorityCount() As Integer
        Return Me.authorityCount
    End Function

    ''' <summary>
    ''' Returns a copy of the first length bytes, so later packing does not change an array already
    ''' handed out.
    ''' </summary>
    Public Function getData() As Byte()
        Dim d(Me.getLength() - 1) As Byte
        Message.copyBytes(Me.data, 0, d, 0, Me.getLength())

        Return d
    End Function

    Public Function getId() As Integer
        Return Me.id
    End Function

    Public Function getLength() As Integer
        Return Me.length
    End Function

    Public Function getQueryCode() As Integer
        Return Me.queryCode
    End Function

    Public Function getQuestionCount() As Integer
        Return Me.questionCount
    End Function

    Public Function getQuestions() As ArrayList
        Return Me.questions
    End Function

    Public Function getResponseCode() As Integer
        Return Me.responseCode
    End Function

    Public Function isAuthoritative() As Boolean
        Return Me.authoritative
    End Function

    Public Function isRecursionAvailable() As Boolean
        Return Me.recursionAvailable
    End Function

    Public Function isRecursionDesired() As Boolean
        Return Me.recursionDesired
    End Function

    Public Function isResponse() As Boolean
        Return Me.response
    End Function

    Public Function isTruncated() As Boolean
        Return Me.truncated
    End Function

    ''' <summary>
    ''' Rewrites the whole message from the fields. It zeroes the buffer, lays out the header, then
    ''' appends the four sections starting at offset 12. length becomes the final write position.
    ''' </summary>
    Public Sub pack()
        ' <get a fresh array of zeroes ... certailny don't want flotsam here>
        Dim i As Integer
        ' Clears the first 512 bytes so that nothing from an earlier pack stays between the newly
        ' written fields.
        For i = 0 To &H200 - 1
            Me.data(i) = 0
        Next i

        ' <id>
        Me.data(0) = CType(((Me.id >> 8) And &HFF), Byte)
        ' The identifier goes out big-endian: 4660 (&H1234) becomes &H12 then &H34.
        Me.data(1) = CType((Me.id And &HFF), Byte)

        ' <query/response>
        Me.data(2) = If((Me.response), CType(&H80, Byte), CType(0, Byte))

        ' <opcode>
        Me.data(2) = CType((Me.data(2) Or CType(((Me.queryCode << 3) And &HFF), Byte)), Byte)

        ' <recursion desired>
        Me.data(2) = CType((Me.data(2) Or If((Me.recursionDesired), 1, 0)), Byte)
        ' Byte 2 now holds QR &H80, the opcode in bits 3–6, AA 4, TC 2 and RD 1. A response with
        ' opcode 0 and RD set gives &H81.
        Me.data(2) = CType((Me.data(2) Or If((Me.authoritative), 4, 0) Or If((Me.truncated), 2, 0)), Byte)

        ' <recursion available>
        Me.data(3) = If((Me.recursionAvailable), CType(&H80, Byte), CType(0, Byte))

        ' <response code>
        Me.data(3) = CType((Me.data(3) Or CType((Me.responseCode And &HFF), Byte)), Byte)

        ' <question count>
        Me.data(4) = CType(((Me.questionCount >> 8) And &HFF), Byte)
        ' Each 16-bit count is stored high byte first; only its low 16 bits are kept.
        Me.data(5) = CType((Me.questionCount And &HFF), Byte)

        ' <answer count>
        Me.data(6) = CType(((Me.answerCount >> 8) And &HFF), Byte)
        Me.data(7) = CType((Me.answerCount And &HFF), Byte)

        ' <authority count>
        Me.data(8) = CType(((Me.authorityCount >> 8) And &HFF), Byte)
        Me.data(9) = CType((Me.authorityCount And &HFF), Byte)

        ' <additional count>
        Me.data(10) = CType(((Me.additionalCount >> 8) And &HFF), Byte)
        Me.data(11) = CType((Me.additionalCount And &HFF), Byte)

        ' <fixed size header - 12 bytes>
        Me.pos = &HC

        ' <questions>
        Me.packQuestions()

        ' <answers>
        Me.packResources(Me.answers)

        ' <authorities>
        Me.packResources(Me.authorities)

        ' <additional>
        Me.packResources(Me.additionals)

        ' After the last section, pos marks the end of the written data, which is the message
        ' length.
        Me.length = Me.pos
    End Sub

    Public Function packByte(ByVal i As Integer) As Boolean
        Me.temp(0) = CType((i And &HFF), Byte)
        Return Me.packBytes(Me.temp, 0, 1)
    End Function

    ''' <summary>
    ''' Copies len bytes at pos and advances pos. If they don't fit within size, a positive limit
    ''' makes it return False without writing; with limit 0 it grows the buffer once by 512 and then
    ''' copies.
    ''' </summary>
    Public Function packBytes(ByVal b() As Byte, ByVal bi As Integer, ByVal len As Integer) As Boolean
        If (Me.pos + len > Me.size) Then
            If (Me.limit > 0) Then
                ' <trying to write past single DNS record buffer size - fail>
                Return False
            End If

            ' <enlarge buffer>
            Me.extend()
        End If
        Message.copyBytes(b, bi, Me.data, Me.pos, len)
        Me.pos += len
        Return True
    End Function

    ''' <summary>
    ''' Big-endian 32-bit write: &amp;H01020304 goes out as 01 02 03 04.
    ''' </summary>
    Public Function packInt(ByVal i As Integer) As Boolean
        Me.temp(0) = CType(((i >> 24) And &HFF), Byte)
        Me.temp(1) = CType(((i >> 16) And &HFF), Byte)
        Me.temp(2) = CType(((i >> 8) And &HFF), Byte)
        Me.temp(3) = CType((i And &HFF), Byte)
        Return Me.packBytes(Me.temp, 0, 4)
    End Function

    ''' <summary>
    ''' Writes a name as length-prefixed ASCII labels, a zero terminator, then type and class as
    ''' 16-bit values. "mail.example.com" becomes 4 mail 7 example 3 com 0. Empty labels from a
    ''' trailing or doubled dot are dropped by the split.
    ''' </summary>
    Private Sub packQuestion(ByVal question As Question)
        Dim dnsName As String = question.GetName()
        Dim type As Integer = question.GetType()
        Dim cls As Integer = question.GetDnsClass()

        For Each label As String In dnsName.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)
            Me.packByte(label.Length)
            Me.packString(label)
        Next label

        Me.packByte(0)
        Me.packShort(type)
        Me.packShort(cls)
    End Sub

    Private Sub packQuestions()
        Dim i As Integer
        For i = 0 To Me.questionCount - 1
            Me.packQuestion(CType(Me.questions(i), Question))
        Next i
    End Sub

    ''' <summary>
    ''' A resource starts like a question (name, type, class), so packQuestion writes that part. The
    ''' resource then writes the rest of its record into this message.
    ''' </summary>
    Private Sub packResource(ByVal resource As Resource)
        Me.packQuestion(resource)
        resource.pack(Me)
    End Sub

    Private Sub packResources(ByVal resources As ArrayList)
        Dim i As Integer
        For i = 0 To resources.Count - 1
            Me.packResource(CType(resources(i), Resource))
        Next i
    End Sub

    ''' <summary>
    ''' Writes the low 16 bits of i, high byte first.
    ''' </summary>
    Public Function packShort(ByVal i As Integer) As Boolean
        Me.temp(0) = CType(((i >> 8) And &HFF), Byte)
        Me.temp(1) = CType((i And &HFF), Byte)
        Return Me.packBytes(Me.temp, 0, 2)
    End Function

    ''' <summary>
    ''' ASCII encoding gives one byte per character; characters outside ASCII become '?'.
    ''' </summary>
    Public Function packString(ByVal s As String) As Boolean
        Dim b() As Byte = System.Text.Encoding.ASCII.GetBytes(s)
        Return Me.packBytes(b, 0, b.Length)
    End Function

    Public Shared Function QueryCodeToString(ByVal queryCode As Integer) As String
        Select Case queryCode
            Case 0
                Return "QUERY"
            Case 1
                Return "IQUERY"
            Case 2
                Return "STATUS"
            Case Else
                Return ("UNKNOWN: " & queryCode)
        End Select
    End Function

    Public Shared Function ResponseCodeToString(ByVal responseCode As Integer) As String
        Select Case responseCode
            Case 0
                Return "NO_ERROR"
            Case 1
                Return "FORMAT_ERROR"
            Case 2
                Return "SERVER_FAILURE"
            Case 3
                Return "NAME_ERROR"
            Case 4
                Return "NOT_IMPLEMENTED"
            Case Else
                Return ("UNKNOWN: " & responseCode)
        End Select
    End Function

    Public Sub setAuthoritative(ByVal authoritative As Boolean)
        Me.authoritative = authoritative
    End Sub

    Public Sub setRecursionAvailable(ByVal available As Boolean)
        Me.recursionAvailable = available
    End Sub

    Public Sub setRecursionDesired(ByVal desired As Boolean)
        Me.recursionDesired = desired
    End Sub

    Public Sub setResponseCode(ByVal code As Integer)
        Me.responseCode = code
    End Sub

    ''' <summary>
    ''' One-line, comma-separated summary in which the flag words appear only when set. A query with
    ''' id 4660, RD and one question prints 4660,Query,QUERY,Desired,NO_ERROR,1,0,0,0.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return (Me.id & "," & (If(Me.response, "Response", "Query")) _
                    & "," & Message.QueryCodeToString(Me.queryCode) & "," _
                    & If(Me.authoritative, "Authoritative,", "") _
                    & If(Me.truncated, "Truncated,", "") _
                    & If(Me.recursionDesired, "Desired,", "") _
                    & If(Me.recursionAvailable, "Availble,", "") _
                    & Message.ResponseCodeToString(Me.responseCode) _
                    & "," & Me.questionCount _
                    & "," & Me.answerCount _
                    & "," & Me.authorityCount _
                    & "," & Me.additionalCount)
    End Function

    ''' <summary>
    ''' Reads the name at pos into name, joining labels with dots. It returns the offset just past
    ''' the name (after its zero byte or its two-byte pointer), or -1 if it runs past length or
    ''' meets a bad pointer. A zero first byte is the root name: nothing is appended and pos + 1 is
    ''' returned.
    ''' </summary>
    Public Function uncompress(ByVal pos As Integer, ByVal name As System.Text.StringBuilder) As Integer
        ' <a message is divided into five parts: header, question, answer,
        ' authority and additiona. we shouldn't in theory encounter a "pointer"
        ' (compressed name) until we are into the question part, but being
        ' paranoid doesn't hurt when code is subjected to the real world.>

        If (pos >= Me.length) Then
            ' <give up>
            Return -1
        End If

        Dim start As Integer = pos
        Dim len As Integer = (Me.data(pos) And &HFF) : pos += 1
        If (len = 0) Then
            ' <zero length - this is the break condition>
            Return pos
        End If

        Do

            If ((len And &HC0) = &HC0) Then
                ' <pointer to elsewhere in message>
                If (pos >= Me.length) Then
                    Return -1
                End If
                Dim ptr As Integer = (((len And &H3F) << 8) Or (Me.data(pos) And &HFF)) : pos += 1
                ' <a pointer must refer to a name that starts earlier in the message>
                If (ptr >= start) Then
                    Return -1
                End If
                ' Each jump must go to an earlier start, so the recursion always moves backwards
                ' and ends. The caller only needs the position after this pointer, so the
                ' recursive result is checked just for -1.
                If (Me.uncompress(ptr, name) = -1) Then
                    Return -1
                End If
                Return pos
            End If

            ' <encoded inline>
            If (pos + len > Me.length) Then
                Return -1
            End If

            name.Append(System.Text.Encoding.ASCII.GetString(Me.data, pos, len))
            pos += len

            If (pos >= Me.length) Then
                ' <off the end>
                Return -1
            End If

            ' <next length - break condition>
            len = (Me.data(pos) And &HFF) : pos += 1
            ' A dot is added only when another label follows, so the name never ends in a dot.
            ' When the next byte is a pointer, the dot comes before the labels it points to.
            If (len <> 0) Then
                name.Append(".")
            End If
        Loop While (len <> 0)

        Return pos
    End Function

    ''' <summary>
    ''' Decodes the header, then the sections in order from offset 12. It returns False when a
    ''' question can't be read, leaving questions as Nothing and the later lists empty; otherwise it
    ''' returns True.
    ''' </summary>
    Public Function unpack() As Boolean
        ' <id>
        Me.id = ((Me.data(0) And &HFF) << 8) + (Me.data(1) And &HFF)

        ' <query/response>
        Me.response = ((Me.data(2) And &H80) = &H80)

        ' <query code>
        Me.queryCode = (Me.data(2) >> 3) And &HF
        ' Only opcodes 0–2 and response codes 0–5 are accepted. Anything else throws DnsException
        ' before any section is touched.
        If ((Me.queryCode < 0) Or (Me.queryCode > 2)) Then
            Throw New DnsException("invalid query code: " & Me.queryCode)
        End If

        ' <authoritative>
        Me.authoritative = ((Me.data(2) And 4) = 4)

        ' <truncated>
        Me.truncated = ((Me.data(2) And 2) = 2)

        ' <recursion desired>
        Me.recursionDesired = ((Me.data(2) And 1) = 1)

        ' <recursion available>
        Me.recursionAvailable = ((Me.data(3) And &H80) = &H80)

        ' <response code>
        Me.responseCode = Me.data(3) And &HF
        If ((Me.responseCode < 0) Or (Me.responseCode > 5)) Then
            Throw New DnsException("invalid response code: " & Me.responseCode)
        End If

        ' <question count>
        Me.questionCount = ((Me.data(4) And &HFF) << 8) Or (Me.data(5) And &HFF)
        If (Me.questionCount < 0) Then
            Throw New DnsException("negative questions")
        End If

        ' <answer count>
        Me.answerCount = ((Me.data(6) And &HFF) << 8) Or (Me.data(7) And &HFF)
        If (Me.answerCount < 0) Then
            Throw New DnsException("negative answers")
        End If

        ' <authority count>
        Me.authorityCount = ((Me.data(8) And &HFF) << 8) Or (Me.data(9) And &HFF)
        If (Me.authorityCount < 0) Then
            Throw New DnsException("negative authorities")
        End If

        ' <additional data count>
        Me.additionalCount = ((Me.data(10) And &HFF) << 8) Or (Me.data(11) And &HFF)
        If (Me.additionalCount < 0) Then
            Throw New DnsException("negative additionals")
        End If

        ' <fixed size header - 12 bytes>
        Me.pos = &HC

        ' <questions>
        Dim list As ArrayList
        ' Each section is read only if the previous one produced a list. A Nothing stops the
        ' chain, and unpack returns False.
        Me.questions = Me.unpackQuestions()
        list = Me.questions
        If (Not list Is Nothing) Then
            ' <answers>
            Me.answers = Me.unpackResources(Me.answerCount)
            list = Me.answers
            If (Not list Is Nothing) Then
                ' <authorities>
                Me.authorities = Me.unpackResources(Me.authorityCount)
                list = Me.authorities
                If (Not list Is Nothing) Then
                    ' <additional>
                    Me.additionals = Me.unpackResources(Me.additionalCount)
                    If (Not Me.additionals Is Nothing) Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads one question at pos: the name via uncompress, then a 2-byte type and a 2-byte class,
    ''' big-endian. It returns Nothing if the name fails or fewer than 4 bytes remain.
    ''' </summary>
    Private Function unpackQuestion() As Question
        Dim name As New StringBuilder()
        Me.pos = Me.uncompress(Me.pos, name)
        If (Me.pos = -1) Then
            Return Nothing
        End If
        Dim dnsName As String = name.ToString()

        If (Me.pos + 4 > Me.length) Then
            Return Nothing
        End If

        Dim type As Integer
        Dim cls As Integer
        type = (Me.data(Me.pos) And &HFF) << 8 : Me.pos += 1
        type = type Or (Me.data(Me.pos) And &HFF) : Me.pos += 1
        cls = (Me.data(Me.pos) And &HFF) << 8 : Me.pos += 1
        cls = cls Or (Me.data(Me.pos) And &HFF) : Me.pos += 1
        Return New Question(dnsName, type, cls)
    End Function

    ''' <summary>
    ''' Stops at the first unreadable question and returns Nothing, so a partly read question list
    ''' is never kept.
    ''' </summary>
    Private Function unpackQuestions() As ArrayList
        Dim list As New ArrayList()
        Dim i As Integer
        For i = 0 To Me.questionCount - 1
            Dim q As Question = Me.unpackQuestion()
            If (Not q Is Nothing) Then
                list.Add(q)
            Else
                Return Nothing
            End If
        Next i

        Return list
    End Function

    ''' <summary>
    ''' Reads one record: the name, then 10 fixed bytes (type 2, class 2, TTL 4, data length 2),
    ''' then hands the data to the resource object. Because of the -1 check at the top, once any
    ''' name has failed, every later record in every later section is returned as Nothing.
    ''' </summary>
    Private Function unpackResource() As Resource
        Dim r As Resource
        Dim name As New StringBuilder()
        If (Me.pos = -1) Then
            Return Nothing
        End If
        Me.pos = Me.uncompress(Me.pos, name)
        If (Me.pos = -1) Then
            Return Nothing
        End If
        Dim dnsName As String = name.ToString()

        If (Me.pos + 10 > Me.length) Then
            Return Nothing
        End If

        Dim type As Integer
        Dim cls As Integer
        Dim ttl As Integer
        Dim dlen As Integer
        type = (Me.data(Me.pos) And &HFF) << 8 : Me.pos += 1
        type = type Or (Me.data(Me.pos) And &HFF) : Me.pos += 1
        cls = (Me.data(Me.pos) And &HFF) << 8 : Me.pos += 1
        cls = cls Or (Me.data(Me.pos) And &HFF) : Me.pos += 1
        ttl = (Me.data(Me.pos) And &HFF) << 24 : Me.pos += 1
        ttl = ttl Or ((Me.data(Me.pos) And &HFF) << 16) : Me.pos += 1
        ttl = ttl Or ((Me.data(Me.pos) And &HFF) << 8) : Me.pos += 1
        ttl = ttl Or (Me.data(Me.pos) And &HFF) : Me.pos += 1
        dlen = (Me.data(Me.pos) And &HFF) << 8 : Me.pos += 1
        dlen = dlen Or (Me.data(Me.pos) And &HFF) : Me.pos += 1

        Select Case type
            ' Type 15 (MX) gets the mail-exchanger class; every other type becomes a generic
            ' Resource.
            Case 15
                r = New Communication.MailExchange(dnsName, type, cls, ttl)
            Case Else
                r = New Resource(dnsName, type, cls, ttl)
        End Select
        ' The data must lie wholly within length before the resource is asked to read it.
        If (Me.pos + dlen > Me.length) Then
            Return Nothing
        End If

        ' The resource reads its data; the next record starts dlen bytes after the data's start.
        Dim dataStart As Integer = Me.pos
        r.unpack(Me.data, Me.pos, dlen, Me)
        Me.pos = dataStart + dlen
        r.ResourceType = type
        Return r
    End Function

    ''' <summary>
    ''' Records that fail to parse are dropped rather than failing the section. The list can
    ''' therefore be shorter than num, while the header count fields keep their original values.
    ''' </summary>
    Private Function unpackResources(ByVal num As Integer) As ArrayList
        Dim list As New ArrayList()

        Dim i As Integer
        For i = 0 To num - 1
            Dim r As Resource = Me.unpackResource()
            If (Not r Is Nothing) Then
                list.Add(r)
            End If
        Next i

        Return list
    End Function


End Class
End Namespace

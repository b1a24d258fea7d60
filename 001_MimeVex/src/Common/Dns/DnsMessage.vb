' Represents a DNS message as a 16-bit identifier, a packed 16-bit flags word and four lists for
' the question, answer, authority and additional sections. The byte-array constructor parses a
' received message. It reads the 12-byte header itself, then passes the same ByRef index and count
' to DnsQuestion and ResourceRecord.Create for each entry, in wire order. ToByteArray works the
' other way: it serializes every entry first so it can size one output array, then writes the
' header and the sections. The flag properties and ToString all read and write one BitVector32
' through shared sections that the shared constructor lays out once.
Imports System
Imports System.Collections
Imports System.Collections.Specialized
Imports System.IO
Imports System.Text

Namespace Common.Dns
Public Class DnsMessage
    ''' <summary>
    ''' The fixed header of all DNS messages is 12 bytes.
    ''' </summary>
    Private Const DnsHeaderLength As Integer = 12

#Region "Member Variables"

    ''' <summary>
    ''' Each instance gets its own four empty section lists. The read-only properties expose them
    ''' directly, so items added through those properties are what ToByteArray counts and writes.
    ''' </summary>
    Private pAdditionalResourceRecords As IList = New ArrayList
    Private pAnswerResourceRecords As IList = New ArrayList
    ''' <summary>
    ''' The section descriptors only describe bit positions, so every instance shares them. They are
    ''' assigned in the shared constructor.
    ''' </summary>
    Private Shared ReadOnly authoritativeAnswerSection As BitVector32.Section
    Private pAuthorityResourceRecords As IList = New ArrayList
    Private pDnsQuestions As IList = New ArrayList
    ''' <summary>
    ''' Holds the whole header flags word in its low 16 bits. Each flag property reads or writes one
    ''' section of it, and ToByteArray writes it back masked to 16 bits.
    ''' </summary>
    Private flags As BitVector32 = New BitVector32()
    Private pIdentifier As UInt16
    Private Shared ReadOnly opCodeSection As BitVector32.Section
    Private Shared ReadOnly recursionAvailableSection As BitVector32.Section
    Private Shared ReadOnly recursionDesiredSection As BitVector32.Section
    Private Shared ReadOnly responseSection As BitVector32.Section
    Private Shared ReadOnly responseCodeSection As BitVector32.Section
    Private Shared ReadOnly truncationSection As BitVector32.Section
    Private Shared ReadOnly z As BitVector32.Section

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Chains the sections from the low bit upward, with each CreateSection placing its field just
    ''' above the previous one. The layout is: response code in bits 0–3, z in bits 4–6, RA 7, RD 8,
    ''' TC 9, AA 10, opcode 11–14 and the response bit 15, matching the DNS header flags word. For
    ''' example, &amp;H8180 reads as a response with RD and RA set and response code 0.
    ''' </summary>
    Shared Sub New()
        responseCodeSection = BitVector32.CreateSection(15S)
        ' z covers the three bits between the response code and RA. Nothing reads or sets it, but
        ' creating it keeps every later section at the right offset.
        z = BitVector32.CreateSection(7S, responseCodeSection)
        recursionAvailableSection = BitVector32.CreateSection(1S, z)
        recursionDesiredSection = BitVector32.CreateSection(1S, recursionAvailableSection)
        truncationSection = BitVector32.CreateSection(1S, recursionDesiredSection)
        authoritativeAnswerSection = BitVector32.CreateSection(1S, truncationSection)
        opCodeSection = BitVector32.CreateSection(15S, authoritativeAnswerSection)
        responseSection = BitVector32.CreateSection(1S, opCodeSection)
    End Sub

    ''' <summary>
    ''' This constructor creates a message intended to be sent to as a DNS
    ''' request or query.
    ''' </summary>
    Public Sub New()
        ' A message built this way starts with identifier 0, all flag bits clear (a request with
        ' opcode 0) and empty sections. Callers fill it through the properties and the lists.
        Dns.ShowNagDialog()
    End Sub

    ''' <summary>
    ''' This constructor creates a message from a DNS server.
    ''' </summary>
    ''' <param name="bytes">The received byte array from the DNS server.</param>
    ''' <param name="index">The starting index of the DNS message in 'bytes'.</param>
    ''' <param name="count">The length, in bytes, of the DNS message.</param>
    Public Sub New(ByVal bytes() As Byte, ByRef index As Int32, ByRef count As Int32)
        Dns.ShowNagDialog()

        ' This reader covers just this message's bytes and reads only the header. The sections
        ' after the header are parsed from the raw array by position.
        Using binaryReader As New BinaryReader(New MemoryStream(bytes, index, count))

            ' Header fields are read big-endian in wire order: identifier, flags, then the
            ' question, answer, authority and additional counts.
            pIdentifier = BigEndian.ReadUshort(binaryReader)
            flags = New BitVector32(CInt(BigEndian.ReadUshort(binaryReader)))
            Dim qdCount As Integer = BigEndian.ReadUshort(binaryReader)
            Dim anCount As Integer = BigEndian.ReadUshort(binaryReader)
            Dim nsCount As Integer = BigEndian.ReadUshort(binaryReader)
            Dim arCount As Integer = BigEndian.ReadUshort(binaryReader)

            ' This moves the caller's ByRef index and count past the header, so they point at the
            ' first question. From here the same two variables go to every question and record
            ' parser in turn, so the sections must be read in this order: questions, answers,
            ' authority, additional.
            index += DnsHeaderLength
            count -= DnsHeaderLength

            ' Each loop runs as many times as its header count says. A count of 0 leaves that list
            ' empty.
            For i As Integer = 0 To qdCount - 1
                Dim question As New DnsQuestion(bytes, index, count)
                pDnsQuestions.Add(question)
            Next

            For i As Integer = 0 To anCount - 1
                Dim rr As ResourceRecord = ResourceRecord.Create(bytes, index, count)
                pAnswerResourceRecords.Add(rr)
            Next

            For i As Integer = 0 To nsCount - 1
                Dim rr As ResourceRecord = ResourceRecord.Create(bytes, index, count)
                pAuthorityResourceRecords.Add(rr)
            Next

            For i As Integer = 0 To arCount - 1
                Dim rr As ResourceRecord = ResourceRecord.Create(bytes, index, count)
                pAdditionalResourceRecords.Add(rr)
            Next

        End Using

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Turns a response code into a lowercase phrase for ToString. A value with no matching enum
    ''' member, such as 11, falls to Case Else and comes back as its number, here "11".
    ''' </summary>
    Private Shared Function GetResponseCodeString(ByVal responseCode As Integer) As String

        Select Case CType(responseCode, ResponseCodes)

            Case ResponseCodes.NoError
                Return "no error"
            Case ResponseCodes.FormatError
                Return "format error"
            Case ResponseCodes.ServerFailure
                Return "server failure"
            Case ResponseCodes.NameError
                Return "name error"
            Case ResponseCodes.NotImplemented
                Return "not implemented"
            Case ResponseCodes.Refused
                Return "refused"
            Case ResponseCodes.DnsNameShouldNotExist
                Return "DNS name should not exist"
            Case ResponseCodes.RecordSetShouldNotExist
                Return "record set should not exist"
            Case ResponseCodes.RecordSetDoesNotExist
                Return "record set does not exist"
            Case ResponseCodes.NotAuthoritativeForZone
                Return "not authoritative for zone"
            Case ResponseCodes.NameNotZone
                Return "name not zone"
            Case ResponseCodes.BadSignature
                Return "bad signature"
            Case ResponseCodes.BadKey
                Return "bad key"
            Case ResponseCodes.BadTimestamp
                Return "bad time stamp"
            Case Else
                Return responseCode.ToString

        End Select

    End Function

#End Region

#Region "Enumerations"

    Public Enum ResponseCodes
        BadKey = 17
        BadSignature = 16
        BadTimestamp = 18
        DnsNameShouldNotExist = 6
        FormatError = 1
        NameError = 3
        NameNotZone = 10
        NoError = 0
        NotAuthoritativeForZone = 9
        NotImplemented = 4
        RecordSetDoesNotExist = 8
        RecordSetShouldNotExist = 7
        Refused = 5
        ServerFailure = 2
    End Enum

    Public Enum OpCodes
        Query = 0
        InverseQuery = 1
        Status = 2
        Unknown = 3
        Notify = 4
        Update = 5
    End Enum

#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' Serializes in two passes. First every question and record is turned into bytes so the total
    ''' length is known; then one exact-size array is filled through a BinaryWriter. For one 20-byte
    ''' question and no records, the result is 12 + 20 = 32 bytes.
    ''' </summary>
    Public Overridable Function ToByteArray() As Byte()

        Dim length As Integer = DnsHeaderLength

        ' With an empty list the upper bound is -1, which gives a zero-length array, so both this
        ' loop and the matching write loop do nothing.
        Dim dnsQuestionArray(pDnsQuestions.Count - 1)() As Byte
        For i As Integer = 0 To pDnsQuestions.Count - 1
            dnsQuestionArray(i) = DirectCast(pDnsQuestions(i), DnsQuestion).ToByteArray()
            length += dnsQuestionArray(i).Length
        Next

        Dim answerResourceRecordArray(pAnswerResourceRecords.Count - 1)() As Byte
        For i As Integer = 0 To pAnswerResourceRecords.Count - 1
            answerResourceRecordArray(i) = DirectCast(pAnswerResourceRecords(i), ResourceRecord).ToByteArray()
            length += answerResourceRecordArray(i).Length
        Next

        Dim authorityResourceRecordArray(pAuthorityResourceRecords.Count - 1)() As Byte
        For i As Integer = 0 To pAuthorityResourceRecords.Count - 1
            authorityResourceRecordArray(i) = DirectCast(pAuthorityResourceRecords(i), ResourceRecord).ToByteArray()
            length += authorityResourceRecordArray(i).Length
        Next

        Dim additionalResourceRecordArray(pAdditionalResourceRecords.Count - 1)() As Byte
        For i As Integer = 0 To pAdditionalResourceRecords.Count - 1
            additionalResourceRecordArray(i) = DirectCast(pAdditionalResourceRecords(i), ResourceRecord).ToByteArray()
            length += additionalResourceRecordArray(i).Length
        Next

        ' The MemoryStream wraps this fixed-size array, so the writes must total exactly length
        ' bytes; a write past its end would throw.
        Dim bytes(length - 1) As Byte

        Using memoryStream As New MemoryStream(bytes)
            Using binaryWriter As New BinaryWriter(memoryStream)

                BigEndian.Write(binaryWriter, pIdentifier)
                ' The flags keep only bits 0–15, which is all the sections use. Each count that
                ' follows is cut to its low 16 bits to fit its header field.
                BigEndian.Write(binaryWriter, CUShort(flags.Data And &HFFFF))
                BigEndian.Write(binaryWriter, CUShort(pDnsQuestions.Count And &HFFFF))
                BigEndian.Write(binaryWriter, CUShort(pAnswerResourceRecords.Count And &HFFFF))
                BigEndian.Write(binaryWriter, CUShort(pAuthorityResourceRecords.Count And &HFFFF))
                BigEndian.Write(binaryWriter, CUShort(pAdditionalResourceRecords.Count And &HFFFF))

                ' Sections are written in the same order the parsing constructor reads them.
                For i As Integer = 0 To dnsQuestionArray.Length - 1
                    binaryWriter.Write(dnsQuestionArray(i))
                Next

                For i As Integer = 0 To answerResourceRecordArray.Length - 1
                    binaryWriter.Write(answerResourceRecordArray(i))
                Next

                For i As Integer = 0 To authorityResourceRecordArray.Length - 1
                    binaryWriter.Write(authorityResourceRecordArray(i))
                Next

                For i As Integer = 0 To additionalResourceRecordArray.Length - 1
                    binaryWriter.Write(additionalResourceRecordArray(i))
                Next

            End Using
        End Using

        Return bytes

    End Function

    ''' <summary>
    ''' Builds a multi-line dump: one line of header fields, then a titled block for each non-empty
    ''' section with one line per entry.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim builder As New StringBuilder
        If Me.flags(responseSection) = 1 Then
            builder.Append("Response: ")
        Else
            builder.Append("Request: ")
        End If
        builder.AppendFormat("id={0}, opcode={1}", Me.pIdentifier, Me.flags(opCodeSection))
        ' Responses show AA, TC, RA and the response code phrase. Requests show only RD, so a
        ' request's other flags are not printed even when set.
        If Me.flags(responseSection) = 1 Then
            builder.AppendFormat(", aa={0}, tc={1}, ra={2}, rcode={3}", New Object() {Me.flags(authoritativeAnswerSection), Me.flags(truncationSection), Me.flags(recursionAvailableSection), DnsMessage.GetResponseCodeString(Me.flags(responseCodeSection))})
        Else
            builder.AppendFormat(", rd={0}", Me.flags(recursionDesiredSection))
        End If
        builder.Append(Environment.NewLine)
        If Me.pDnsQuestions.Count > 0 Then
            builder.Append(Environment.NewLine + "Questions" + Environment.NewLine)
            For Each question As DnsQuestion In Me.pDnsQuestions
                builder.Append(question.ToString)
                builder.Append(Environment.NewLine)
            Next
        End If
        If Me.pAnswerResourceRecords.Count > 0 Then
            builder.Append(Environment.NewLine + "Answer Records" + Environment.NewLine)
            For Each rr As ResourceRecord In Me.pAnswerResourceRecords
                builder.Append(rr.ToString)
                builder.Append(Environment.NewLine)
            Next
        End If
        If Me.pAuthorityResourceRecords.Count > 0 Then
            builder.Append(Environment.NewLine + "Authority Records" + Environment.NewLine)
            For Each rr As ResourceRecord In Me.pAuthorityResourceRecords
                builder.Append(rr.ToString)
                builder.Append(Environment.NewLine)
            Next
        End If
        If Me.pAdditionalResourceRecords.Count > 0 Then
            builder.Append(Environment.NewLine + "Additional Records" + Environment.NewLine)
            For Each rr As ResourceRecord In Me.pAdditionalResourceRecords
                builder.Append(rr.ToString)
                builder.Append(Environment.NewLine)
            Next
        End If
        Return builder.ToString
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Each list property returns the live list, not a copy; changes made through it are what
    ''' ToByteArray writes.
    ''' </summary>
    Public ReadOnly Property AdditionalResourceRecords() As IList
        Get
            Return pAdditionalResourceRecords
        End Get
    End Property

    Public ReadOnly Property AnswerResourceRecords() As IList
        Get
            Return pAnswerResourceRecords
        End Get
    End Property

    ''' <summary>
    ''' Each Boolean flag property maps to a one-bit section. True stores 1, False stores 0, and the
    ''' getter compares the stored value with 1.
    ''' </summary>
    Public Property AuthoritativeAnswer() As Boolean
        Get
            Return flags(authoritativeAnswerSection) = 1
        End Get
        Set(ByVal value As Boolean)
            Me.flags(authoritativeAnswerSection) = If(value, 1, 0)
        End Set
    End Property

    Public ReadOnly Property AuthorityResourceRecords() As IList
        Get
            Return pAuthorityResourceRecords
        End Get
    End Property

    Public ReadOnly Property DnsQuestions() As IList
        Get
            Return pDnsQuestions
        End Get
    End Property

    Public Property Identifier() As UInt16
        Get
            Return pIdentifier
        End Get
        Set(ByVal value As UInt16)
            pIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' OpCode and ResponseCode expose the 4-bit fields as raw integers. The OpCodes and
    ''' ResponseCodes enums name values for them.
    ''' </summary>
    Public Property OpCode() As Int32
        Get
            Return flags(opCodeSection)
        End Get
        Set(ByVal value As Int32)
            flags(opCodeSection) = value
        End Set
    End Property

    Public Property RecursionAvailable() As Boolean
        Get
            Return flags(recursionAvailableSection) = 1
        End Get
        Set(ByVal value As Boolean)
            Me.flags(recursionAvailableSection) = If(value, 1, 0)
        End Set
    End Property

    Public Property RecursionDesired() As Boolean
        Get
            Return flags(recursionDesiredSection) = 1
        End Get
        Set(ByVal Value As Boolean)
            flags(recursionDesiredSection) = If(Value, 1, 0)
        End Set
    End Property

    Public Property Response() As Boolean
        Get
            Return flags(responseSection) = 1
        End Get
        Set(ByVal value As Boolean)
            Me.flags(responseSection) = If(value, 1, 0)
        End Set
    End Property

    Public Property ResponseCode() As Int32
        Get
            Return flags(responseCodeSection)
        End Get
        Set(ByVal value As Int32)
            Me.flags(responseCodeSection) = value
        End Set
    End Property

    Public Property Truncation() As Boolean
        Get
            Return flags(truncationSection) = 1
        End Get
        Set(ByVal value As Boolean)
            Me.flags(truncationSection) = If(value, 1, 0)
        End Set
    End Property

#End Region

End Class

End Namespace

Imports System.IO
Imports System.Text

Namespace Common.Dns
    ''' <summary>
    ''' The part common to every resource record: owner name, type, class, TTL and RDLENGTH, all
    ''' big-endian. Subclasses read and write the RDATA that follows.
    ''' </summary>
    Public MustInherit Class ResourceRecord
        ''' <summary>
        ''' The type (2 bytes), class (2), TTL (4) and RDLENGTH (2) that follow the owner name.
        ''' </summary>
        Private Const FixedLength As Integer = 10

        Private m_name As DnsName
        Private m_type As UShort
        Private m_class As UShort
        Private m_ttl As UInteger
        Private m_dataLength As UShort

        ''' <summary>
        ''' Starts with an empty owner name, which ToByteArray writes as the single zero octet of
        ''' the root.
        ''' </summary>
        Public Sub New()
            m_name = New DnsName()
        End Sub

        ''' <summary>
        ''' Leaves index on the first RDATA byte and count reduced to match.
        ''' </summary>
        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            m_name = New DnsName(bytes, index, count)
            ' A reader over only the remaining count bytes, starting after the owner name, used to
            ' read the ten fixed bytes.
            Using reader As New BinaryReader(New MemoryStream(bytes, index, count))
                m_type = BigEndian.ReadUshort(reader)
                m_class = BigEndian.ReadUshort(reader)
                m_ttl = BigEndian.ReadUint(reader)
                m_dataLength = BigEndian.ReadUshort(reader)
            End Using
            index += FixedLength
            count -= FixedLength
        End Sub

        ''' <summary>
        ''' Builds the record class for the type found at index. Afterwards index is on the byte that
        ''' follows the RDATA, whatever the subclass consumed.
        ''' </summary>
        Public Shared Function Create(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer) As ResourceRecord
            ' Works on copies of index and count, so the owner name is parsed once only to find
            ' the fixed fields. The caller's position does not move before the subclass reads.
            Dim start As Integer = index
            Dim startCount As Integer = count
            Dim peekIndex As Integer = index
            Dim peekCount As Integer = count
            Dim owner As New DnsName(bytes, peekIndex, peekCount)
            ' Checked before the direct indexing below, which would otherwise read past the data
            ' the caller allowed.
            If peekCount < FixedLength Then Throw New DnsException("The resource record is truncated.")
            ' Type and RDLENGTH are read straight from the bytes, big-endian. Type bytes 00 0F
            ' give 15, an MXRecord, and RDLENGTH bytes 00 04 at offsets 8 and 9 give 4, so dataEnd
            ' is 14 bytes past the end of the name.
            Dim recordType As Integer = (CInt(bytes(peekIndex)) << 8) Or bytes(peekIndex + 1)
            Dim dataLength As Integer = (CInt(bytes(peekIndex + 8)) << 8) Or bytes(peekIndex + 9)
            Dim dataEnd As Integer = peekIndex + FixedLength + dataLength

            Dim record As ResourceRecord
            Select Case recordType
                Case 1 : record = New ARecord(bytes, index, count)
                Case 5 : record = New CNAMERecord(bytes, index, count)
                Case 6 : record = New SOARecord(bytes, index, count)
                Case 7 : record = New MBRecord(bytes, index, count)
                Case 8 : record = New MGRecord(bytes, index, count)
                Case 9 : record = New MRRecord(bytes, index, count)
                Case 12 : record = New PTRRecord(bytes, index, count)
                Case 13 : record = New HINFORecord(bytes, index, count)
                Case 14 : record = New MINFORecord(bytes, index, count)
                Case 15 : record = New MXRecord(bytes, index, count)
                Case 16 : record = New TXTRecord(bytes, index, count)
                Case 17 : record = New RPRecord(bytes, index, count)
                Case 20 : record = New ISDNRecord(bytes, index, count)
                Case 22 : record = New NSAPRecord(bytes, index, count)
                Case 23 : record = New NSAPPTRRecord(bytes, index, count)
                Case 25 : record = New KEYRecord(bytes, index, count)
                Case 26 : record = New PXRecord(bytes, index, count)
                Case 29 : record = New LOCRecord(bytes, index, count)
                Case 33 : record = New SRVRecord(bytes, index, count)
                Case 34 : record = New ATMARecord(bytes, index, count)
                ' Any type not listed, including 2, gets a NULLRecord.
                Case Else : record = New NULLRecord(bytes, index, count)
            End Select

            ' Recomputed from dataEnd rather than taken from the subclass, so a subclass that
            ' reads more or less than RDLENGTH still leaves the next record aligned. For example,
            ' start 12, startCount 100 and dataEnd 40 give index 40 and count 72.
            count = startCount - (dataEnd - start)
            index = dataEnd
            Return record
        End Function

        ''' <summary>
        ''' Owner name, type, class, TTL and DataLength; subclasses append their RDATA.
        ''' </summary>
        Public Overridable Function ToByteArray() As Byte()
            ' Writes the owner name without compression and DataLength as stored, so a subclass
            ' must keep DataLength equal to the RDATA it appends.
            Dim nameBytes() As Byte = m_name.ToByteArray()
            Dim bytes(nameBytes.Length + FixedLength - 1) As Byte
            Using writer As New BinaryWriter(New MemoryStream(bytes))
                writer.Write(nameBytes)
                BigEndian.Write(writer, m_type)
                BigEndian.Write(writer, m_class)
                BigEndian.Write(writer, m_ttl)
                BigEndian.Write(writer, m_dataLength)
            End Using
            Return bytes
        End Function

        Public Overrides Function ToString() As String
            Dim builder As New StringBuilder
            ' Type and class print as numbers, not as DnsTypes or DnsClasses names.
            builder.AppendFormat("name={0}, type={1}, class={2}, ttl={3}, rdata length={4}", _
             New Object() {m_name.ToString(), m_type, m_class, m_ttl, m_dataLength})
            Return builder.ToString()
        End Function

        Public Property Name() As DnsName
            Get
                Return m_name
            End Get
            Set(ByVal value As DnsName)
                m_name = value
            End Set
        End Property

        Public Property RecordType() As UShort
            Get
                Return m_type
            End Get
            Set(ByVal value As UShort)
                m_type = value
            End Set
        End Property

        Public Property RecordClass() As UShort
            Get
                Return m_class
            End Get
            Set(ByVal value As UShort)
                m_class = value
            End Set
        End Property

        Public Property TimeToLive() As UInteger
            Get
                Return m_ttl
            End Get
            Set(ByVal value As UInteger)
                m_ttl = value
            End Set
        End Property

        Public Property DataLength() As UShort
            Get
                Return m_dataLength
            End Get
            Set(ByVal value As UShort)
                m_dataLength = value
            End Set
        End Property
    End Class
End Namespace

' Models several DNS resource record types on top of ResourceRecord, plus a helper for network
' byte order. Each type has an empty constructor for building a record by hand and a parsing
' constructor that lets the base class read the common part first. It then reads its own fields
' from the same buffer, with index and count passed by reference so each step continues where the
' previous one stopped. ToByteArray reverses this: it takes the base bytes, appends the type's
' fields in the order they were parsed, and writes them into an array sized to the sum of the
' parts. MX uses BigEndian for its 16-bit preference.
Imports System.IO
Imports System.Text


Namespace Common.Dns

    ''' <summary>
    ''' Record whose only own field is a single domain name, read right after the base part.
    ''' </summary>
    Public Class MGRecord
        Inherits ResourceRecord

        Private m_mailboxName As DnsName

        ' This constructor will create an instance of a DNS resource record
        ' type MG class IN. 
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The base constructor runs first so that index and count point past the base part when
        ''' the mailbox name is parsed from the same buffer.
        ''' </summary>
        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            MyBase.new(bytes, index, count)
            m_mailboxName = New DnsName(bytes, index, count)
        End Sub

        Public Overrides Function ToByteArray() As Byte()

            Dim headerBytes() As Byte = MyBase.ToByteArray()
            ' MailboxName must be assigned before serializing a record built with the empty
            ' constructor, because the name is used here without a check for Nothing.
            Dim nameBytes() As Byte = m_mailboxName.ToByteArray()

            ' The message length is the header length + the name length.
            Dim messageLength As Integer = headerBytes.Length + nameBytes.Length
            ' The array is sized from the two lengths so the writer fills it exactly; for example,
            ' 10 header bytes and 12 name bytes give a 22-byte array with the name starting at
            ' offset 10.
            Dim messageBytes() As Byte = New Byte(messageLength - 1) {}

            Using writer As BinaryWriter = New BinaryWriter(New MemoryStream(messageBytes))
                writer.Write(headerBytes)
                writer.Write(nameBytes)
            End Using

            Return messageBytes

        End Function


        Public Overrides Function ToString() As String

            Dim builder As New StringBuilder

            builder.AppendFormat("MG: {0}, mgmname={1}", _
             MyBase.ToString(), m_mailboxName.ToString())

            Return builder.ToString()
        End Function


        Public Property MailboxName() As DnsName
            Get
                Return m_mailboxName
            End Get

            Set(ByVal Value As DnsName)
                m_mailboxName = Value
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Record with a 16-bit preference followed by a domain name; the preference comes first on the
    ''' wire, and parsing and serialization both keep that order.
    ''' </summary>
    Public Class MXRecord
        Inherits ResourceRecord

        Private Const PreferenceLength As Integer = 2

        Private m_exchangeName As DnsName

        ' Lower numbers are higher preference.
        Private m_preference As UShort


        ' This constructor will create an instance of a DNS resource record
        ' type MX class IN.  
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)

            MyBase.New(bytes, index, count)

            ' The reader covers the buffer from the current index, so its first two bytes are the
            ' preference that follows the base part; the reader's position does not move index, so
            ' index is advanced by hand afterwards.
            Using reader As BinaryReader = New BinaryReader(New MemoryStream(bytes, index, count))
                ' Convert the byte array into native data types.
                m_preference = BigEndian.ReadUshort(reader)

                ' Update the byte index and the remaining count.
                index += PreferenceLength
                ' Count is kept in step with index because DnsName receives both and reads the
                ' exchange name from the updated position; for example, index 40 and count 20
                ' become index 42 and count 18.
                count -= PreferenceLength
                m_exchangeName = New DnsName(bytes, index, count)
            End Using

        End Sub


        Public Overrides Function ToByteArray() As Byte()

            Dim headerBytes() As Byte = MyBase.ToByteArray()
            ' ExchangeName must be set before serializing a record built with the empty
            ' constructor.
            Dim nameBytes() As Byte = m_exchangeName.ToByteArray()

            ' The message length is the header length + the preference (2 bytes)
            ' and the exchange name length.
            Dim messageLength As Integer = headerBytes.Length + PreferenceLength _
             + nameBytes.Length

            ' Length is header plus the two preference bytes plus the name; for example, 10 + 2 +
            ' 8 gives 18 bytes.
            Dim messageBytes() As Byte = New Byte(messageLength - 1) {}

            Using writer As BinaryWriter = New BinaryWriter(New MemoryStream(messageBytes))
                writer.Write(headerBytes)
                ' Preference is written most significant byte first, matching how the parsing
                ' constructor reads it.
                BigEndian.Write(writer, m_preference)
                writer.Write(nameBytes)
            End Using

            Return messageBytes

        End Function


        Public Overrides Function ToString() As String

            Dim builder As New StringBuilder

            builder.AppendFormat("MX: {0}, preference={1}, exchange={2}", _
             MyBase.ToString(), m_preference, m_exchangeName.ToString())

            Return builder.ToString()
        End Function


        Public Property ExchangeName() As DnsName
            Get
                Return m_exchangeName
            End Get
            Set(ByVal Value As DnsName)
                m_exchangeName = Value
            End Set
        End Property


        Public Property Preference() As UShort
            Get
                Return m_preference
            End Get
            Set(ByVal Value As UShort)
                m_preference = Value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Record holding two domain names, a mailbox name followed by a text name, in that wire order.
    ''' </summary>
    Friend Class RPRecord
        Inherits ResourceRecord

        Private m_mailboxName As DnsName
        Private m_textName As DnsName


        ' This constructor will create an instance of a DNS resource record
        ' type RP class IN.  
        Public Sub New()
            MyBase.New()
        End Sub


        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)

            ' The mailbox name is parsed first and the text name second from the shared index and
            ' count, so swapping these lines would put each name in the wrong field.
            m_mailboxName = New DnsName(bytes, index, count)
            m_textName = New DnsName(bytes, index, count)

        End Sub


        Public Overrides Function ToByteArray() As Byte()

            Dim headerBytes() As Byte = MyBase.ToByteArray()
            Dim mailboxNameBytes() As Byte = m_mailboxName.ToByteArray()
            Dim textNameBytes() As Byte = m_textName.ToByteArray()

            ' The message length is the header length + the name length.
            Dim messageLength As Integer = headerBytes.Length + mailboxNameBytes.Length + textNameBytes.Length
            ' Length is the header plus both names; both properties must be set before serializing
            ' a record built with the empty constructor.
            Dim messageBytes() As Byte = New Byte(messageLength - 1) {}

            Using writer As BinaryWriter = New BinaryWriter(New MemoryStream(messageBytes))
                writer.Write(headerBytes)
                writer.Write(mailboxNameBytes)
                writer.Write(textNameBytes)
            End Using

            Return messageBytes

        End Function


        Public Overrides Function ToString() As String

            Dim builder As New StringBuilder

            builder.AppendFormat("RP: {0}, mbox-dname={1}, txt-dname={2}", _
             MyBase.ToString(), m_mailboxName.ToString(), m_textName.ToString())

            Return builder.ToString()

        End Function


        Public Property MailboxName() As DnsName
            Get
                Return m_mailboxName
            End Get

            Set(ByVal Value As DnsName)
                m_mailboxName = Value
            End Set
        End Property


        Public Property TextName() As DnsName
            Get
                Return m_textName
            End Get

            Set(ByVal Value As DnsName)
                m_textName = Value
            End Set
        End Property

    End Class


    ' ASDN Point to Point (PX)
    Friend Class PXRecord
        Inherits ResourceRecord

        ' This constructor will create an instance of a DNS resource record
        ' type PX class IN. 
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)

            Using reader As New BinaryReader(New MemoryStream(bytes, index, count))
            End Using
        End Sub


        ''' <summary>
        ''' The serialized form is exactly the base record's bytes, copied into a new array of the
        ''' same length.
        ''' </summary>
        Public Overrides Function ToByteArray() As Byte()

            Dim headerBytes() As Byte = MyBase.ToByteArray()

            ' The message length is the header length.
            Dim messageLength As Integer = headerBytes.Length
            Dim messageBytes() As Byte = New Byte(messageLength - 1) {}

            Using writer As BinaryWriter = New BinaryWriter(New MemoryStream(messageBytes))
                writer.Write(headerBytes)
            End Using

            Return messageBytes

        End Function


        Public Overrides Function ToString() As String

            Dim builder As New StringBuilder

            builder.AppendFormat("PX: {0}", MyBase.ToString())

            Return builder.ToString()

        End Function
    End Class


    ' LOC
    Friend Class LOCRecord
        Inherits ResourceRecord

        ' This constructor will create an instance of a DNS resource record
        ' type LOC class IN. 
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)

            Using reader As New BinaryReader(New MemoryStream(bytes, index, count))
            End Using
        End Sub


        ''' <summary>
        ''' The serialized form is exactly the base record's bytes, copied into a new array of the
        ''' same length.
        ''' </summary>
        Public Overrides Function ToByteArray() As Byte()

            Dim headerBytes() As Byte = MyBase.ToByteArray()

            ' The message length is the header length.
            Dim messageLength As Integer = headerBytes.Length
            Dim messageBytes() As Byte = New Byte(messageLength - 1) {}

            Using writer As BinaryWriter = New BinaryWriter(New MemoryStream(messageBytes))
                writer.Write(headerBytes)
            End Using
            Return messageBytes
        End Function

        Public Overrides Function ToString() As String

            Dim builder As New StringBuilder

            builder.AppendFormat("LOC: {0}", MyBase.ToString())

            Return builder.ToString()

        End Function
    End Class


    ''' <summary>
    ''' Converts between native unsigned integers and network byte order, most significant byte
    ''' first. The readers consume bytes left to right, so bytes 12 34 56 78 read as a UInteger give
    ''' &amp;H12345678, and bytes 01 00 read as a UShort give 256.
    ''' </summary>
    Friend Class BigEndian

        ' Big-endian is network byte order.  Convert the bytes into
        ' a native integer data type.
        Public Shared Function ReadUint(ByVal binaryReader As BinaryReader) As UInteger
            ' Read the left most byte first.
            Return (CUInt(binaryReader.ReadByte()) << 24) _
             + (CUInt(binaryReader.ReadByte()) << 16) _
             + (CUInt(binaryReader.ReadByte()) << 8) _
             + binaryReader.ReadByte()
        End Function


        ' Big-endian is network byte order.  Convert the bytes into
        ' a native integer data type.
        Public Shared Function ReadUshort(ByVal binaryReader As BinaryReader) As UShort
            ' Read the left most byte first.
            Return CUShort((CInt(binaryReader.ReadByte()) << 8) + binaryReader.ReadByte())
        End Function


        ''' <summary>
        ''' Writes two bytes, high byte first: &amp;H1234 becomes 12 then 34. Shifts bind tighter
        ''' than And in Visual Basic, so each mask applies to the already-shifted value.
        ''' </summary>
        Public Shared Sub Write(ByVal binaryWriter As BinaryWriter, ByVal valueToWrite As UShort)
            binaryWriter.Write(CByte(valueToWrite >> 8 And &HFF))
            binaryWriter.Write(CByte(valueToWrite And &HFF))
        End Sub

        ''' <summary>
        ''' Writes four bytes using shifts of 24, 16, 8 and 0, the mirror of ReadUint;
        ''' &amp;H0A0B0C0D is written as 0A 0B 0C 0D.
        ''' </summary>
        Public Shared Sub Write(ByVal binaryWriter As BinaryWriter, ByVal valueToWrite As UInteger)
            binaryWriter.Write(CByte(valueToWrite >> 24 And &HFFUI))
            binaryWriter.Write(CByte(valueToWrite >> 16 And &HFFUI))
            binaryWriter.Write(CByte(valueToWrite >> 8 And &HFFUI))
            binaryWriter.Write(CByte(valueToWrite And &HFFUI))
        End Sub
    End Class


End Namespace

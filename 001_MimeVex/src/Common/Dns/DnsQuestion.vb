' Models one entry of a DNS question section: a name plus a 16-bit type and class. Parsing reads
' the name through DnsName and then the two codes through BigEndian, moving index and count past
' them. ToByteArray writes the same three parts in the same order the parser reads them.
Imports System
Imports System.IO
Imports System.Text
Namespace  Common.Dns
    Public Class DnsQuestion
        Private domainName As DnsName
        Private m_questionClass As UInt16
        Private m_questionType As UInt16
        Private Const QuestionClassLength As Integer = 2
        Private Const QuestionTypeLength As Integer = 2
        ''' <summary>
        ''' Class codes as carried in the question; the properties hold raw UInt16 values, so
        ''' callers convert these enum members themselves.
        ''' </summary>
        Public Enum QClasses
            [IN] = 1
            CS = 2
            CH = 3
            HS = 4
            ANY = 255
        End Enum
        ''' <summary>
        ''' Type codes are not in ascending order (TKEY and TSIG follow MAILA), and several numbers
        ''' have no member, so a parsed type may match none of these.
        ''' </summary>
        Public Enum QTypes
            A = 1
            NS = 2
            MD = 3
            MF = 4
            CNAME = 5
            SOA = 6
            MB = 7
            MG = 8
            MR = 9
            NULL = 10
            WKS = 11
            PTR = 12
            HINFO = 13
            MINFO = 14
            MX = 15
            TXT = 16
            RP = 17
            AFSDB = 18
            X25 = 19
            ISDN = 20
            RT = 21
            NSAP = 22
            NSAPPTR = 23
            SIG = 24
            KEY = 25
            PX = 26
            GPOS = 27
            AAAA = 28
            LOC = 29
            NXT = 30
            SRV = 33
            ATMA = 34
            IXFR = 251
            AXFR = 252
            MAILB = 253
            MAILA = 254
            TKEY = 249
            TSIG = 250
            ALL = 255
        End Enum
        ''' <summary>
        ''' Leaves type and class at 0, which matches no member of either enum.
        ''' </summary>
        Public Sub New()
            domainName = New DnsName()
        End Sub
        Public Sub New(ByVal domainName As String, _
          ByVal questionType As UInt16, _
          ByVal questionClass As UInt16)
            Me.domainName = New DnsName(domainName)
            Me.m_questionType = questionType
            Me.m_questionClass = questionClass
        End Sub
        ''' <summary>
        ''' Expects the encoded name at index, followed by 4 more bytes within count.
        ''' </summary>
        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            'Get the domain name. The domainName object's constructor will
            'shift the index past the end of the domain name.
            domainName = New DnsName(bytes, index, count)
            ' The reader covers only the count bytes from the index left by DnsName, so the type
            ' is read right after the name.
            Using br As New BinaryReader(New MemoryStream(bytes, index, count))
                m_questionType = BigEndian.ReadUshort(br)
                m_questionClass = BigEndian.ReadUshort(br)
                'Shift the index past the QType and QClass values.
                index += 4
                'Decrement the length of the remaining bytes by the length of the
                'QType and QClass values.
                count -= 4
            End Using
        End Sub
        ''' <summary>
        ''' A question takes the encoded name length plus 4 bytes; a 10-byte name gives a 14-byte
        ''' array, with the type at offsets 10-11 and the class at 12-13.
        ''' </summary>
        Public Function ToByteArray() As Byte()
            'Get the encoded domain name.
            Dim dnBytes() As Byte = domainName.ToByteArray()
            'Allocate enough space for the domain name, question type, and question class.
            Dim b() As Byte = New Byte((dnBytes.Length + QuestionTypeLength + QuestionClassLength) - 1) {}
            Using bw As New BinaryWriter(New MemoryStream(b))
                'Write the encoded domain name.
                bw.Write(dnBytes)
                'Write the question type.
                BigEndian.Write(bw, m_questionType)
                'Write the question class.
                BigEndian.Write(bw, m_questionClass)
            End Using
            Return b
        End Function
        ''' <summary>
        ''' Prints the raw numeric codes, not enum names, for example qtype=15 rather than MX.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder()
            Dim rn As String = domainName.ToString()
            sb.AppendFormat("qname={0}, qtype={1}, qclass={2}", _
              New Object() {rn, m_questionType, m_questionClass})
            Return sb.ToString()
        End Function
        ''' <summary>
        ''' Reads and writes the Name of the wrapped DnsName, so the next ToByteArray encodes the
        ''' new value.
        ''' </summary>
        Public Property DnsName() As String
            Get
                Return domainName.Name
            End Get
            Set(ByVal value As String)
                domainName.Name = value
            End Set
        End Property
        Public Property QuestionClass() As UInt16
            Get
                Return m_questionClass
            End Get
            Set(ByVal value As UInt16)
                m_questionClass = value
            End Set
        End Property
        Public Property QuestionType() As UInt16
            Get
                Return m_questionType
            End Get
            Set(ByVal value As UInt16)
                m_questionType = value
            End Set
        End Property
    End Class
End Namespace

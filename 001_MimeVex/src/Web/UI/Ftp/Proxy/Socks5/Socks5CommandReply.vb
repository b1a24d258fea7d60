Option Explicit On
Option Strict On

Imports System.IO
Imports System.Net
Imports System.Text

Namespace Web.UI.Ftp.Proxy.Socks5
    ' Just for reference, the server returns the following
    ' response:
    '   +----+-----+-------+------+----------+----------+
    '   |VER | REP |  RSV  | ATYP | BND.ADDR | BND.PORT |
    '   +----+-----+-------+------+----------+----------+
    '   | 1  |  1  | X'00' |  1   | Variable |    2     |
    '   +----+-----+-------+------+----------+----------+
    ' Where:
    '   o  VER    protocol version: X'05'
    '   o  REP    Reply field:
    '       o  X'00' succeeded
    '       o  X'01' general SOCKS server failure
    '       o  X'02' connection not allowed by ruleset
    '       o  X'03' Network unreachable
    '       o  X'04' Host unreachable
    '       o  X'05' Connection refused
    '       o  X'06' TTL expired
    '       o  X'07' Command not supported
    '       o  X'08' Address type not supported
    '       o  X'09' to X'FF' unassigned
    '   o  RSV    RESERVED
    '   o  ATYP   address type of following address
    '       o  IP V4 address: X'01'
    '       o  DOMAINNAME: X'03'
    '       o  IP V6 address: X'04'
    '   o  BND.ADDR       server bound address
    '   o  BND.PORT       server bound port in network octet order

    Friend Class Socks5CommandReply
        Private m_addressType As AddressType
        Private m_replyCode As ReplyCode
        Private m_serverBoundAddress As String
        Private m_serverBoundPort As Integer
        Private m_versionNumber As Byte
        Private Const ipv6AddressLength As Integer = 16
        ''' <summary>
        ''' Two bytes carry only the version and the reply code. Any longer reply is parsed for the
        ''' address type, bound address and port.
        ''' </summary>
        Private Const minimumReplyLength As Integer = 2

        ' Constructors
        Public Sub New(ByVal bytes() As Byte, ByVal index As Integer, ByVal count As Integer)
            ' Reject a reply shorter than two bytes before reading, so the version and reply code
            ' are always present.
            If count < minimumReplyLength Then
                Throw New ProxyException("The command reply is too short.")
            End If

            ' The reader only sees the count bytes starting at index, never the rest of the
            ' caller's buffer.
            Using binaryReader As New BinaryReader(New MemoryStream(bytes, index, count))

                ' Bytes one and two return the version number and the reply code,
                ' respectively.
                m_versionNumber = binaryReader.ReadByte()
                ' The cast does not validate the value, so an unassigned code keeps its numeric
                ' value and the caller only checks it against Succeeded.
                m_replyCode = CType(binaryReader.ReadByte(), ReplyCode)

                ' There should always be at least four bytes, and in that case
                ' they are the two reserved bytes, the address type, and the
                ' length of the address,
                If count > minimumReplyLength Then

                    ' Skip the first reserved byte
                    binaryReader.ReadByte()

                    ' Read the address type
                    m_addressType = CType(binaryReader.ReadByte(), AddressType)
                    Select Case m_addressType
                        Case AddressType.IPv4
                            ' Get the IP address
                            m_serverBoundAddress = (New IPAddress(binaryReader.ReadBytes(4))).ToString()

                        Case AddressType.DomainName
                            ' Get the length of the value for the address.
                            Dim length As Byte = binaryReader.ReadByte()

                            ' Now get the hostname
                            Dim hostNameBytes() As Byte = binaryReader.ReadBytes(CInt(length))
                            ' The length byte limits the host name to 255 bytes. Encoding.Default
                            ' is the system's ANSI code page, so non-ASCII names depend on the
                            ' machine.
                            m_serverBoundAddress = New String(Encoding.Default.GetChars(hostNameBytes))

                        Case AddressType.IPv6
                            Dim ipAddressBytes() As Byte = binaryReader.ReadBytes(ipv6AddressLength)
                            m_serverBoundAddress = (New IPAddress(ipAddressBytes)).ToString()

                        ' Without a known address type, the position of the port cannot be found,
                        ' so parsing stops here.
                        Case Else
                            ' The address type is unknown, so we cannot figure
                            ' the data length.
                            Dim message As String = "The address type is unknown."
                            Proxy.Trace(message)
                            Throw New ProxyException(message)

                    End Select
                    ' Get the server bound port
                    m_serverBoundPort = BigEndian.ReadUshort(binaryReader)
                Else
                    ' A two-byte reply has no address part. The type is left at the zero value,
                    ' the address at Nothing and the port at 0.
                    m_addressType = CType(0, AddressType)
                    m_serverBoundAddress = Nothing
                    m_serverBoundPort = 0
                End If
            End Using
        End Sub

        ' Properties
        Public ReadOnly Property AddressType() As AddressType
            Get
                Return m_addressType
            End Get
        End Property

        Public ReadOnly Property ReplyCode() As ReplyCode
            Get
                Return m_replyCode
            End Get
        End Property

        Public ReadOnly Property ServerBoundAddress() As String
            Get
                Return m_serverBoundAddress
            End Get
        End Property

        Public ReadOnly Property ServerBoundPort() As Integer
            Get
                Return m_serverBoundPort
            End Get
        End Property

        Public ReadOnly Property VersionNumber() As Byte
            Get
                Return m_versionNumber
            End Get
        End Property
    End Class
End Namespace

' Parses and serializes an SOA resource record. The common header comes first, then the primary
' name server and responsible mailbox names, then a fixed block of five big-endian 32-bit values.
' The constructor reads these in that order from the shared index and count cursor. ToByteArray
' writes them back in the same order, so a parsed record re-encodes to the same field layout. The
' properties expose every field for reading and setting.
Imports System.IO
Imports System.Text

Namespace Common.Dns
    Public Class SOARecord
        Inherits ResourceRecord
        ''' <summary>
        ''' The five UInteger fields take four bytes each, giving the 20-byte fixed block that
        ''' follows the two names.
        ''' </summary>
        Private Const TotalFixedLength As Integer = 20

        Private _expiryInterval As UInteger
        Private _minimumInterval As UInteger
        Private _primaryNameServer As DnsName
        Private _refreshInterval As UInteger
        Private _responsibleMailbox As DnsName
        Private _retryInterval As UInteger
        Private _versionNumber As UInteger


        Public Sub New()
        End Sub

        Public Sub New(bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)
            ' The names are built in wire order, primary server first and responsible mailbox
            ' second. The fixed block is then read from index and count as they stand after both
            ' names.
            _primaryNameServer = New DnsName(bytes, index, count)
            _responsibleMailbox = New DnsName(bytes, index, count)

            ' The reader's stream begins at the current index, so each ReadUint takes the next
            ' four bytes of the fixed block.
            Using br As New BinaryReader(New MemoryStream(bytes, index, count))
                _versionNumber = BigEndian.ReadUint(br)
                _refreshInterval = BigEndian.ReadUint(br)
                _retryInterval = BigEndian.ReadUint(br)
                _expiryInterval = BigEndian.ReadUint(br)
                _minimumInterval = BigEndian.ReadUint(br)
                ' The cursor is advanced by the constant length, not by the reader's position, so
                ' it lands on the byte after the minimum field. For example, index 40 becomes 60
                ' and count 50 becomes 30.
                index += TotalFixedLength
                count -= TotalFixedLength
            End Using
        End Sub

        Public Overrides Function ToByteArray() As Byte()
            Dim headerBytes As Byte() = MyBase.ToByteArray()
            Dim primaryNameServerBytes As Byte() = _primaryNameServer.ToByteArray()
            Dim responsibleMailboxBytes As Byte() = _responsibleMailbox.ToByteArray()
            ' The size is the header plus both encoded names plus 20. With a 10-byte header and
            ' names of 12 and 15 bytes, the buffer is 57 bytes.
            Dim totalLength As Integer = headerBytes.Length + TotalFixedLength + primaryNameServerBytes.Length + responsibleMailboxBytes.Length
            Dim bytes As Byte() = New Byte(totalLength - 1) {}
            Using bw As New BinaryWriter(New MemoryStream(bytes))
                bw.Write(headerBytes)
                bw.Write(primaryNameServerBytes)
                bw.Write(responsibleMailboxBytes)
                ' The fixed values follow the names in the same order the constructor reads them,
                ' which keeps the encoding symmetric with parsing.
                BigEndian.Write(bw, _versionNumber)
                BigEndian.Write(bw, _refreshInterval)
                BigEndian.Write(bw, _retryInterval)
                BigEndian.Write(bw, _expiryInterval)
                BigEndian.Write(bw, _minimumInterval)
            End Using

            Return bytes
        End Function

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder()
            ' The labels use the conventional SOA field names, so VersionNumber appears as serial.
            sb.AppendFormat("SOA: {0}, mname={1}, rname={2}, serial={3}, refresh={4}, retry={5}, expire={6}, minimum={7}", _
                MyBase.ToString(), _primaryNameServer.ToString(), _responsibleMailbox.ToString(), _versionNumber, _refreshInterval, _retryInterval, _expiryInterval, _minimumInterval)

            Return sb.ToString()
        End Function

#Region " Public Properties "


        Public Property ExpiryInterval() As UInteger
            Get
                Return _expiryInterval
            End Get
            Set(value As UInteger)
                _expiryInterval = value
            End Set
        End Property


        Public Property MinimumInterval() As UInteger
            Get
                Return _minimumInterval
            End Get
            Set(value As UInteger)
                _minimumInterval = value
            End Set
        End Property


        Public Property PrimaryNameServer() As DnsName
            Get
                Return _primaryNameServer
            End Get
            Set(value As DnsName)
                _primaryNameServer = value
            End Set
        End Property


        Public Property RefreshInterval() As UInteger
            Get
                Return _refreshInterval
            End Get
            Set(value As UInteger)
                _refreshInterval = value
            End Set
        End Property


        Public Property ResponsibleMailbox() As DnsName
            Get
                Return _responsibleMailbox
            End Get
            Set(value As DnsName)
                _responsibleMailbox = value
            End Set
        End Property


        Public Property RetryInterval() As UInteger
            Get
                Return _retryInterval
            End Get
            Set(value As UInteger)
                _retryInterval = value
            End Set
        End Property

        Public Property VersionNumber() As UInteger
            Get
                Return _versionNumber
            End Get
            Set(value As UInteger)
                _versionNumber = value
            End Set
        End Property

#End Region

    End Class
End Namespace

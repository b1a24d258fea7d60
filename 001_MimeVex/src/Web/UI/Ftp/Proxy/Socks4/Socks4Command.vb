Imports System.IO
Imports System.Net

Namespace Web.UI.Ftp.Proxy.Socks4
''' <summary>
''' Holds the fields of a SOCKS4 or SOCKS4A request and turns them into its wire bytes through
''' ToByteArray.
''' </summary>
Friend MustInherit Class Socks4Command

#Region "Private Constants"

    ''' <summary>
    ''' In SOCKS4A this address tells the proxy to resolve the host name sent after the user name
    ''' instead of using the address field.
    ''' </summary>
    Private Const inadmissableIpAddress As String = "0.0.0.1"
    Private Const socks4VersionNumber As Byte = &H4

#End Region

#Region "Private Fields"

    Private _commandCode As CommandCode
    Private _destinationAddress As String
    Private _destinationPort As Integer
    Private _isSocks4A As Boolean
    Private _userName As String
    ''' <summary>
    ''' Always 4, since the field has no setter.
    ''' </summary>
    Private _versionNumber As Byte = socks4VersionNumber

#End Region

#Region "Internal Constructors"

    ''' <summary>
    ''' Only the command code is fixed here; address, port, user name and the SOCKS4A flag must be
    ''' set through properties before ToByteArray.
    ''' </summary>
    Friend Sub New(ByVal commandCode As CommandCode)
        Me._commandCode = commandCode
    End Sub

#End Region

#Region "Private Methods"

    Private Function DestinationAddressToByteArray(ByRef failedToResolve As Boolean) As Byte()
        ' Reset first so the caller sees False whenever resolution succeeds.
        failedToResolve = False
        Dim address As IPAddress = Nothing
        Try
            address = Proxy.ResolveAddress(_destinationAddress)
        Catch e As Exception
            ' Plain SOCKS4 has no way to send a host name, so a resolution failure propagates and
            ' ToByteArray wraps it.
            If Not _isSocks4A Then
                Throw e
            End If
            address = IPAddress.Parse(inadmissableIpAddress)
            failedToResolve = True
        End Try
        Return address.GetAddressBytes()
    End Function

#End Region

#Region "Public Methods"

    Public Function ToByteArray() As Byte()
        Dim buffer As Byte()
        Try
            ' Layout: version, command, two-byte big-endian port, address bytes, user name, NUL.
            ' Port 21, user "ab", resolved host: 04, code, 00 15, four address bytes, 61 62, 00,
            ' which is 11 bytes.
            Dim memoryStream As New MemoryStream
            Using writer As New BinaryWriter(memoryStream)
                writer.Write(_versionNumber)
                writer.Write(CByte(_commandCode))

                ' CUShort raises OverflowException for ports outside 0 to 65535, which the Catch
                ' below turns into ProxyException.
                BigEndian.Write(writer, CUShort(_destinationPort))

                Dim ipDestinationFailedToResolve As Boolean
                writer.Write(DestinationAddressToByteArray(ipDestinationFailedToResolve))

                ' With no user name only the NUL terminator is written, giving an empty user ID.
                If _userName IsNot Nothing Then
                    writer.Write(System.Text.Encoding.Default.GetBytes(_userName))
                End If
                writer.Write(CByte(0))

                ' The host name is appended only for SOCKS4A after local resolution failed, so a
                ' resolved SOCKS4A request is byte-for-byte a SOCKS4 one.
                If _isSocks4A Then
                    If ipDestinationFailedToResolve Then
                        writer.Write(System.Text.Encoding.Default.GetBytes(_destinationAddress))
                        writer.Write(CByte(0))
                    End If
                End If
            End Using
            ' ToArray still works after the Using block has disposed the writer and its stream.
            buffer = memoryStream.ToArray()
        Catch e As Exception
            Dim errorMessage As String = "Failed to convert the SOCK4 command to a byte array."
            If Proxy.TraceEnabled Then
                Proxy.Trace(errorMessage)
                Proxy.Trace(e.ToString)
            End If
            Throw New ProxyException(errorMessage, e)
        End Try
        Return buffer
    End Function

#End Region

#Region "Public Properties"

    Public ReadOnly Property CommandCode() As CommandCode
        Get
            Return _commandCode
        End Get
    End Property

    Public Property DestinationAddress() As String
        Get
            Return _destinationAddress
        End Get
        Set(ByVal value As String)
            _destinationAddress = value
        End Set
    End Property

    Public Property DestinationPort() As Integer
        Get
            Return _destinationPort
        End Get
        Set(ByVal value As Integer)
            _destinationPort = value
        End Set
    End Property

    ''' <summary>
    ''' Decides in ToByteArray whether an unresolvable destination raises an error or falls back to
    ''' sending the host name.
    ''' </summary>
    Public Property IsSocks4A() As Boolean
        Get
            Return _isSocks4A
        End Get
        Set(ByVal value As Boolean)
            _isSocks4A = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _userName
        End Get
        Set(ByVal value As String)
            _userName = value
        End Set
    End Property

    Public ReadOnly Property VersionNumber() As Byte
        Get
            Return _versionNumber
        End Get
    End Property

#End Region

End Class
End Namespace

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace Web.UI.Ftp.Proxy.Socks5
    ''' <summary>
    ''' The SOCKS5 connect request: version, Connect, a reserved byte, the destination address
    ''' (IPv4, IPv6 or a name the proxy resolves) and the port, most significant byte first.
    ''' </summary>
    Friend Class Socks5ConnectCommand

        ''' <summary>
        ''' The version byte that opens every SOCKS5 request.
        ''' </summary>
        Private Const socks5VersionNumber As Byte = 5

        ''' <summary>
        ''' May hold an IP literal or a host name; ToByteArray tries to parse it to choose the
        ''' address type.
        ''' </summary>
        Private m_destinationAddress As String
        Private m_destinationPort As Integer

        Public Function ToByteArray() As Byte()
            Try
                Dim stream As New MemoryStream

                ' Disposing the writer also closes the MemoryStream, but ToArray still works on a
                ' closed MemoryStream.
                Using writer As New BinaryWriter(stream)
                    writer.Write(socks5VersionNumber)
                    writer.Write(CByte(CommandCode.Connect))
                    ' The reserved byte is always zero.
                    writer.Write(CByte(0))

                    Dim address As IPAddress = Nothing
                    If IPAddress.TryParse(m_destinationAddress, address) Then
                        If address.AddressFamily = AddressFamily.InterNetworkV6 Then
                            writer.Write(CByte(AddressType.IPv6))
                        Else
                            writer.Write(CByte(AddressType.IPv4))
                        End If
                        writer.Write(address.GetAddressBytes())
                    Else
                        ' A name goes out as its ASCII bytes after a single length byte, so a
                        ' 15-character name is preceded by 15. CByte throws on names over 255
                        ' bytes, and the Catch below wraps that error.
                        Dim nameBytes() As Byte = Encoding.ASCII.GetBytes(m_destinationAddress)
                        writer.Write(CByte(AddressType.DomainName))
                        writer.Write(CByte(nameBytes.Length))
                        writer.Write(nameBytes)
                    End If

                    ' CUShort throws for ports outside 0 to 65535. Port 2121 (8 * 256 + 73)
                    ' becomes the bytes 0x08 0x49.
                    BigEndian.Write(writer, CUShort(m_destinationPort))
                End Using

                Return stream.ToArray()
            Catch e As Exception
                ' Every failure is rethrown as a ProxyException, and the details are traced only
                ' when the proxy switch is on.
                Dim errorMessage As String = "Failed to convert the SOCKS5 connect command to a byte array."
                If Proxy.TraceEnabled Then
                    Proxy.Trace(errorMessage)
                    Proxy.Trace(e.ToString)
                End If
                Throw New ProxyException(errorMessage, e)
            End Try
        End Function

        Public Property DestinationAddress() As String
            Get
                Return m_destinationAddress
            End Get
            Set(ByVal value As String)
                m_destinationAddress = value
            End Set
        End Property

        Public Property DestinationPort() As Integer
            Get
                Return m_destinationPort
            End Get
            Set(ByVal value As Integer)
                m_destinationPort = value
            End Set
        End Property

    End Class
End Namespace

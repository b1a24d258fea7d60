' Parses the SOCKS5 method-selection reply, which is the server's two-byte answer holding its
' version number and the authentication method it chose.
Namespace Web.UI.Ftp.Proxy.Socks5

    Friend Class Socks5MethodReply
        Private Const fixedLength As Integer = 2
        Private _methodType As MethodType
        Private _versionNumber As Byte

        Public Sub New(ByVal bytes As Byte(), ByVal index As Integer, ByVal count As Integer)
            ' Traces and rejects buffers shorter than two bytes so both ReadByte calls have data;
            ' any bytes past the first two are ignored.
            If count < fixedLength Then
                Dim message As String = "The method reply is too short."
                Proxy.Trace(message)
                Throw New ProxyException(message)
            End If
            ' Reads only the count bytes starting at index, so bytes {5, 0} give version 5 and
            ' method value 0.
            Using reader As New System.IO.BinaryReader(New System.IO.MemoryStream(bytes, index, count))
                _versionNumber = reader.ReadByte()
                _methodType = CType(reader.ReadByte(), MethodType)
            End Using
        End Sub

        Public ReadOnly Property MethodType() As MethodType
            Get
                Return _methodType
            End Get
        End Property

        Public ReadOnly Property VersionNumber() As Byte
            Get
                Return _versionNumber
            End Get
        End Property
    End Class
End Namespace

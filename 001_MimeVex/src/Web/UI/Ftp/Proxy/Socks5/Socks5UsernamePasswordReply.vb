' Parses a two-byte reply from a slice of a buffer. The first byte is kept as the version number
' and the second is cast to AuthenticationStatus.
Imports System.IO

Namespace Web.UI.Ftp.Proxy.Socks5

Friend Class Socks5UsernamePasswordReply

  Private Const fixedLength As Integer = 2

  Public Sub New(ByVal bytes As Byte(), ByVal index As Integer, ByVal count As Integer)
  
    ' Slices shorter than two bytes are traced and rejected with ProxyException; any bytes past
    ' the first two are ignored.
    If count < fixedLength Then
      Dim message As String = "The username/password reply is too short."
      
      Proxy.Trace(message)
      
      Throw New ProxyException(message)
    End If
    
    Using b As BinaryReader = New BinaryReader(New MemoryStream(bytes, index, count))
      Me._versionNumber = b.ReadByte()
      ' CType does not check that the byte matches a defined AuthenticationStatus member, so
      ' unknown codes are kept as raw values.
      Me._authenticationStatus = CType(b.ReadByte(), AuthenticationStatus)
    End Using
  End Sub
  
  Private _authenticationStatus As AuthenticationStatus
  Public ReadOnly Property AuthenticationStatus() As AuthenticationStatus
    Get
      Return Me._authenticationStatus
    End Get
  End Property

  Private _versionNumber As Byte 
  Public ReadOnly Property VersionNumber() As Byte
    Get
      Return Me._versionNumber
    End Get
  End Property
End Class

End Namespace

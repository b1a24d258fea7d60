' Serializes a username/password authentication request as one byte array. It holds a version
' byte, then the username, then the password; each is written as a one-byte length followed by its
' bytes in the system default encoding. Any failure while building it is traced when proxy tracing
' is on and rethrown as a ProxyException that wraps the cause.
Imports System.IO

Imports MimeVex.Web.UI.Ftp.Proxy

Namespace Web.UI.Ftp.Proxy.Socks5

  ''' <summary>
  ''' Represents a SOCKS5 username/password command sent by a Socks5Client to a SOCKS5 proxy server.
  ''' </summary>
  Friend Class Socks5UsernamePasswordCommand

#Region " Constants "

    ''' <summary>
    ''' Written as the first byte of every message that ToByteArray builds.
    ''' </summary>
    Private Const authenticationVersionNumber As Byte = &H1

#End Region

#Region " Fields "

    Private m_password As String
    Private m_userName As String
    Private m_versionNumber As Byte

#End Region

#Region " Constructor "

    Public Sub New(ByVal userName As String, ByVal password As String)
      Me.m_versionNumber = authenticationVersionNumber
      Me.m_userName = userName
      Me.m_password = password
    End Sub

#End Region

#Region " Methods "

    Public Function ToByteArray() As Byte()
      Try
        Dim memoryStream As New MemoryStream
        Using binaryWriter As New BinaryWriter(memoryStream)

          ' write version number
          binaryWriter.Write(m_versionNumber)

          ' write username
          If m_userName IsNot Nothing AndAlso m_userName.Length > 0 Then
            Dim userNameBytes As Byte() = System.Text.Encoding.Default.GetBytes(m_userName)
            ' CByte raises an overflow for an encoded length above 255, and the Catch below turns
            ' it into a ProxyException; a name such as "bob" becomes 03 followed by its three
            ' bytes.
            binaryWriter.Write(CByte(userNameBytes.Length))
            binaryWriter.Write(userNameBytes)
          Else
            ' A Nothing or empty username still takes one length byte of zero, so the password
            ' length byte always follows it directly.
            binaryWriter.Write(CByte(0))
          End If

          If m_password IsNot Nothing AndAlso m_password.Length > 0 Then
            ' write password
            Dim passwordBytes As Byte() = System.Text.Encoding.Default.GetBytes(m_password)
            binaryWriter.Write(CByte(passwordBytes.Length))
            binaryWriter.Write(passwordBytes)
          Else
            binaryWriter.Write(CByte(0))
          End If

        End Using
        ' ToArray still works after the Using block has disposed the writer and closed the stream.
        Return memoryStream.ToArray()
      Catch exception As Exception
        Dim message As String = "Failed to convert the SOCK5 username/password command to a byte array."
        If Proxy.TraceEnabled Then
          Proxy.Trace(message)
          Proxy.Trace(exception.ToString)
        End If
        Throw New ProxyException(message, exception)
      End Try
    End Function

#End Region

#Region " Properties "

    Public ReadOnly Property Password() As String
      Get
        Return m_password
      End Get
    End Property

    Public ReadOnly Property UserName() As String
      Get
        Return m_userName
      End Get
    End Property

    Public ReadOnly Property VersionNumber() As Byte
      Get
        Return m_versionNumber
      End Get
    End Property

#End Region

  End Class

End Namespace

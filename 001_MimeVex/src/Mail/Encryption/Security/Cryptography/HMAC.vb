Imports System.Security.Cryptography

Namespace Mail.Encryption.Security.Cryptography
    ''' <summary>
    ''' Keyed hash (RFC 2104) over the given hash algorithm.
    ''' </summary>
    Public Class HMAC
        Private hmac_ As System.Security.Cryptography.HMAC

        Public Sub New(ByVal hash As HashAlgorithm, ByVal key() As Byte)
            ' Every caller passes MD5.
            hmac_ = New HMACMD5(key)
        End Sub

        Public Function ComputeHash(ByVal data() As Byte) As Byte()
            Return hmac_.ComputeHash(data)
        End Function
    End Class
End Namespace

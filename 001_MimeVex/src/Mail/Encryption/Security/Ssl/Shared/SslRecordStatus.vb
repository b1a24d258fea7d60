Namespace Mail.Encryption.Security.Ssl.Shared

' <summary>
' Represents the result of protection algorithm.
' </summary>
Friend Structure SslRecordStatus
    Public Status As SslStatus
    Public Buffer As Byte()
    Public Decrypted As Byte()

    ''' <summary>
    ''' Fills all three public fields from the arguments in one step; because the fields are public,
    ''' callers may also read or replace each one on its own afterward.
    ''' </summary>
    Public Sub New(ByVal recordStatus As SslStatus, ByVal recordBuffer As Byte(), ByVal decryptedData As Byte())
        Me.Status = recordStatus
        Me.Buffer = recordBuffer
        Me.Decrypted = decryptedData
    End Sub
End Structure

End Namespace

Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Namespace Mail.Encryption.Security.Certificates

    Public Enum AuthType
        Server = 0
    End Enum

    Public Enum CertificateStatus
        ValidCertificate = 0
        UntrustedChain = 1
        NameMismatch = 2
        NoCertificate = 3
    End Enum

    Public Class Certificate
        ''' <summary>
        ''' Held as an X509Certificate2 because that type's ToString(Boolean) produces the verbose
        ''' text returned below.
        ''' </summary>
        Private cert_ As X509Certificate2

        Public Sub New(ByVal cert As X509Certificate)
            cert_ = New X509Certificate2(cert)
        End Sub

        Public Overloads Function ToString(ByVal verbose As Boolean) As String
            Return cert_.ToString(verbose)
        End Function
    End Class

    ''' <summary>
    ''' The server's chain with the errors the framework found while checking it for one host.
    ''' </summary>
    Public Class CertificateChain
        Private cert_ As X509Certificate
        Private chain_ As X509Chain
        Private errors_ As SslPolicyErrors
        Private host_ As String

        Public Sub New(ByVal cert As X509Certificate, ByVal chain As X509Chain, ByVal errors As SslPolicyErrors, ByVal host As String)
            cert_ = cert
            chain_ = chain
            errors_ = errors
            host_ = host
        End Sub

        ''' <summary>Leaf first.</summary>
        Public Function GetCertificates() As Certificate()
            ' Uses the built chain when it has elements, in the chain's own order, and falls back
            ' to the single server certificate otherwise; with neither, the result is an empty
            ' array, never Nothing.
            Dim list As New List(Of Certificate)
            If chain_ IsNot Nothing AndAlso chain_.ChainElements.Count > 0 Then
                For Each el As X509ChainElement In chain_.ChainElements
                    list.Add(New Certificate(el.Certificate))
                Next
            ElseIf cert_ IsNot Nothing Then
                list.Add(New Certificate(cert_))
            End If
            Return list.ToArray()
        End Function

        Public Function VerifyChain(ByVal server As String, ByVal type As AuthType) As CertificateStatus
            ' Checks run from most to least specific, so a missing certificate outranks a name
            ' mismatch, which outranks any other error: errors holding both
            ' RemoteCertificateNameMismatch and RemoteCertificateChainErrors report NameMismatch.
            If cert_ Is Nothing OrElse (errors_ And SslPolicyErrors.RemoteCertificateNotAvailable) <> 0 Then Return CertificateStatus.NoCertificate
            If (errors_ And SslPolicyErrors.RemoteCertificateNameMismatch) <> 0 Then Return CertificateStatus.NameMismatch
            If errors_ <> SslPolicyErrors.None Then Return CertificateStatus.UntrustedChain
            ' Even with no framework errors, the server argument must equal the host used in the
            ' handshake, ignoring case: "IMAP.HOST" matches "imap.host", but a different host
            ' gives NameMismatch.
            If Not String.Equals(server, host_, StringComparison.OrdinalIgnoreCase) Then Return CertificateStatus.NameMismatch
            Return CertificateStatus.ValidCertificate
        End Function
    End Class
End Namespace

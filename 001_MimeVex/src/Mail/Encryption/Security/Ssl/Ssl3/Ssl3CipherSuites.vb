Imports System.Security.Cryptography

Namespace Mail.Encryption.Security.Ssl.Ssl3

''' <summary>
''' 實現一組符合指定模式比如RC4_128_EXPORT40_WITH_MD5密碼的演算法
''' </summary>
Friend NotInheritable Class Ssl3CipherSuites

    ''' <summary>
    ''' The private constructor stops instances from being made, so callers use the two shared
    ''' functions directly.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Derives the master secret by reading from an Ssl3DeriveBytes stream built over the premaster
    ''' secret and both randoms, with the last argument set to True.
    ''' </summary>
    Public Shared Function GenerateMasterSecret(ByVal premaster As Byte(), ByVal clientRandom As Byte(), ByVal serverRandom As Byte()) As Byte()
        Dim stream As New Ssl3DeriveBytes(premaster, clientRandom, serverRandom, True)
        ' A fixed 48 bytes are requested, whatever the length of the premaster secret.
        Dim master As Byte() = stream.GetBytes(48)

        stream.Dispose()
        Return master
    End Function

    ''' <summary>
    ''' Builds a CipherSuite for one end of the connection by expanding the master secret into MAC
    ''' secrets, keys and IVs, reworking them for exportable suites, then pairing the transforms and
    ''' MACs by direction.
    ''' </summary>
    Public Shared Function InitializeCipherSuite(ByVal master As Byte(), ByVal clientrnd As Byte(), ByVal serverrnd As Byte(), ByVal definition As [Shared].CipherDefinition, ByVal entity As ConnectionEnd) As [Shared].CipherSuite
        Dim cs As New [Shared].CipherSuite()
        Dim symcipher As SymmetricAlgorithm = DirectCast(Activator.CreateInstance(definition.BulkCipherAlgorithm), SymmetricAlgorithm)

        ' CBC is chosen only when the definition has an IV; with BulkIVSize 0 the cipher keeps its
        ' default mode.
        If definition.BulkIVSize > 0 Then symcipher.Mode = CipherMode.CBC
        symcipher.Padding = PaddingMode.None
        ' Block size follows the IV size in bits, so an 8-byte IV gives 64; padding is off, so
        ' inputs must already be whole blocks.
        symcipher.BlockSize = definition.BulkIVSize * 8

        Dim stream As New Ssl3DeriveBytes(master, clientrnd, serverrnd, False)

        ' The key block is read in this fixed order: both MAC secrets, then both keys, then both
        ' IVs; reordering these reads would give this end different material than its peer.
        Dim client_mac_secret As Byte() = stream.GetBytes(definition.HashSize)
        Dim server_mac_secret As Byte() = stream.GetBytes(definition.HashSize)
        Dim client_key As Byte() = stream.GetBytes(definition.BulkKeySize)
        Dim server_key As Byte() = stream.GetBytes(definition.BulkKeySize)
        Dim client_iv As Byte() = stream.GetBytes(definition.BulkIVSize)
        Dim server_iv As Byte() = stream.GetBytes(definition.BulkIVSize)

        stream.Dispose()

        ' For exportable suites, each key is replaced by an MD5 over the short key plus both
        ' randoms, truncated to BulkExpandedSize; MD5 yields 16 bytes, so a larger size would make
        ' the copy throw.
        If definition.Exportable Then
            Dim hash As MD5 = New MD5CryptoServiceProvider()

            hash.TransformBlock(client_key, 0, client_key.Length, client_key, 0)
            hash.TransformBlock(clientrnd, 0, clientrnd.Length, clientrnd, 0)
            hash.TransformFinalBlock(serverrnd, 0, serverrnd.Length)

            client_key = New Byte(definition.BulkExpandedSize - 1) {}
            Array.Copy(hash.Hash, 0, client_key, 0, client_key.Length)

            hash.Initialize()

            hash.TransformBlock(server_key, 0, server_key.Length, server_key, 0)
            hash.TransformBlock(serverrnd, 0, serverrnd.Length, serverrnd, 0)
            hash.TransformFinalBlock(clientrnd, 0, clientrnd.Length)

            server_key = New Byte(definition.BulkExpandedSize - 1) {}
            Array.Copy(hash.Hash, 0, server_key, 0, server_key.Length)

            hash.Initialize()

            ' Export IVs come from the randoms alone and not from the derived IV bytes: client
            ' random first for the client IV, and the reverse order for the server IV.
            hash.TransformBlock(clientrnd, 0, clientrnd.Length, clientrnd, 0)
            hash.TransformFinalBlock(serverrnd, 0, serverrnd.Length)

            client_iv = New Byte(definition.BulkIVSize - 1) {}
            Array.Copy(hash.Hash, 0, client_iv, 0, client_iv.Length)

            hash.Initialize()

            hash.TransformBlock(serverrnd, 0, serverrnd.Length, serverrnd, 0)
            hash.TransformFinalBlock(clientrnd, 0, clientrnd.Length)

            server_iv = New Byte(definition.BulkIVSize - 1) {}
            Array.Copy(hash.Hash, 0, server_iv, 0, server_iv.Length)

            hash.Clear()
        End If

        ' Each end encrypts and signs with its own key, IV and MAC secret and decrypts and
        ' verifies with the peer's, so the client and server settings mirror each other.
        If entity = ConnectionEnd.Client Then
            cs.Encryptor = symcipher.CreateEncryptor(client_key, client_iv)
            cs.Decryptor = symcipher.CreateDecryptor(server_key, server_iv)
            cs.LocalHasher = New Ssl3RecordMAC(definition.HashAlgorithmType, client_mac_secret)
            cs.RemoteHasher = New Ssl3RecordMAC(definition.HashAlgorithmType, server_mac_secret)
        Else
            cs.Encryptor = symcipher.CreateEncryptor(server_key, server_iv)
            cs.Decryptor = symcipher.CreateDecryptor(client_key, client_iv)
            cs.LocalHasher = New Ssl3RecordMAC(definition.HashAlgorithmType, server_mac_secret)
            cs.RemoteHasher = New Ssl3RecordMAC(definition.HashAlgorithmType, client_mac_secret)
        End If

        'Clear private keys
        Array.Clear(client_mac_secret, 0, client_mac_secret.Length)
        Array.Clear(server_mac_secret, 0, server_mac_secret.Length)
        Array.Clear(client_key, 0, client_key.Length)
        Array.Clear(server_key, 0, server_key.Length)
        Array.Clear(client_iv, 0, client_iv.Length)
        Array.Clear(server_iv, 0, server_iv.Length)

        Return cs
    End Function

End Class

End Namespace

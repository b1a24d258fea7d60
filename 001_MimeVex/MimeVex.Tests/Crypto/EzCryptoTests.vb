Imports System.Text
Imports MimeVex.Crypto

''' <summary>
''' Every theory here runs once per algorithm value in its InlineData list, so one test body checks
''' each ezCrypto entry point with all four ciphers.
''' </summary>
Public Class EzCryptoTests
    Private Const Text As String = "Twenty-one bytes long" ' not a whole number of 8-byte blocks

    <Theory>
    <InlineData(AlgorithmTypes.Rijndael)>
    <InlineData(AlgorithmTypes.RC2)>
    <InlineData(AlgorithmTypes.TripleDES)>
    <InlineData(AlgorithmTypes.BlowFish)>
    Public Sub StringsStreamsAndFilesRoundTrip(ByVal algorithm As AlgorithmTypes)
        Dim crypto As New ezCrypto(algorithm)
        Dim errors As New List(Of String)
        ' ErrorMessage events are collected and do not fail the test at once. The stream asserts
        ' below join them into the failure message, so a False result shows the reason the crypto
        ' object reported.
        AddHandler crypto.ErrorMessage, Sub(sender, e) errors.Add(e.Message)
        Dim cipher As String = crypto.Encrypt(Text, "secret password")
        Assert.NotEqual(Text, cipher)
        Assert.Equal(Text, crypto.Decrypt(cipher, "secret password"))

        Dim plain As Byte() = Encoding.ASCII.GetBytes(Text)
        Dim encrypted As New MemoryStream
        Assert.True(crypto.Encrypt(New MemoryStream(plain), encrypted), String.Join("; ", errors))
        Dim decrypted As New MemoryStream
        ' ToArray copies out the ciphertext even if Encrypt closed the target. A new stream over
        ' those bytes starts at position 0, while reading encrypted itself would start at its end
        ' after the writes.
        Assert.True(crypto.Decrypt(New MemoryStream(encrypted.ToArray()), decrypted), String.Join("; ", errors))
        Assert.Equal(plain, decrypted.ToArray())

        ' A fresh GUID-named folder keeps the four theory cases from sharing file names. The
        ' Finally removes the folder and everything in it, even when an assert fails.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            File.WriteAllBytes(Path.Combine(folder, "plain"), plain)
            ' Another reader holds each source open, so it can only be opened for reading.
            Using New FileStream(Path.Combine(folder, "plain"), FileMode.Open, FileAccess.Read, FileShare.Read)
                ' The test holds the source open with FileShare.Read. Encrypt therefore succeeds
                ' only if it opens the file for reading with a share mode that admits the existing
                ' reader; asking for write access would fail.
                Assert.True(crypto.Encrypt(Path.Combine(folder, "plain"), Path.Combine(folder, "cipher"), "file key", True))
            End Using
            Using New FileStream(Path.Combine(folder, "cipher"), FileMode.Open, FileAccess.Read, FileShare.Read)
                Assert.True(crypto.Decrypt(Path.Combine(folder, "cipher"), Path.Combine(folder, "back"), "file key", True))
            End Using
            Assert.Equal(plain, File.ReadAllBytes(Path.Combine(folder, "back")))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Theory>
    <InlineData(AlgorithmTypes.Rijndael)>
    <InlineData(AlgorithmTypes.RC2)>
    <InlineData(AlgorithmTypes.TripleDES)>
    <InlineData(AlgorithmTypes.BlowFish)>
    Public Sub AWrongKeyRaisesErrorMessageAndGivesEmptyText(ByVal algorithm As AlgorithmTypes)
        Dim crypto As New ezCrypto(algorithm)
        Dim errors As New List(Of String)
        AddHandler crypto.ErrorMessage, Sub(sender, e) errors.Add(e.Message)
        Dim cipher As String = crypto.Encrypt(Text, "right key")
        ' A wrong key must not throw. The string overload is expected to return an empty string
        ' and raise ErrorMessage exactly once.
        Assert.Equal("", crypto.Decrypt(cipher, "wrong key"))
        Assert.Single(errors)
    End Sub

    <Theory>
    <InlineData(AlgorithmTypes.Rijndael)>
    <InlineData(AlgorithmTypes.RC2)>
    <InlineData(AlgorithmTypes.TripleDES)>
    <InlineData(AlgorithmTypes.BlowFish)>
    Public Sub AKeptOpenStreamGetsItsFinalBlock(ByVal algorithm As AlgorithmTypes)
        Dim crypto As New ezCrypto(algorithm)
        ' With PersistentStream set, the output stream stays open after Encrypt, which the
        ' CanWrite assert checks. The 21-byte text ends inside a block, so the round trip also
        ' proves the final padded block was written before Encrypt returned.
        crypto.PersistentStream = True
        Dim plain As Byte() = Encoding.ASCII.GetBytes(Text)
        Dim encrypted As New MemoryStream
        Assert.True(crypto.Encrypt(New MemoryStream(plain), encrypted))
        Assert.True(encrypted.CanWrite)
        Dim decrypted As New MemoryStream
        Assert.True(crypto.Decrypt(New MemoryStream(encrypted.ToArray()), decrypted))
        Assert.Equal(plain, decrypted.ToArray())
    End Sub

    <Fact>
    Public Sub AnEngineMadeFromAProviderRoundTrips()
        ' The engine takes the key and IV as strings on each call, so decryption needs both
        ' strings exactly as they were used for encryption.
        Dim engine As New SymmetricAlgorithmEngine(New System.Security.Cryptography.RijndaelManaged())
        Dim cipher As String = engine.Encrypting(Text, "provider key", "provider iv")
        Assert.Equal(Text, engine.Decrypting(cipher, "provider key", "provider iv"))
    End Sub

    <Theory>
    <InlineData(CharSet.ASCII)>
    <InlineData(CharSet.UniCode)>
    Public Sub PasswordCheckPassesAndStripsTheCrc(ByVal characterSet As CharSet)
        Dim crypto As New ezCrypto()
        crypto.CharacterSet = characterSet
        ' With the password check on, Decrypt must still return exactly the original text, so
        ' whatever check data Encrypt embeds is removed. PasswordValidation is expected to fire
        ' once with Valid True for each character set.
        crypto.EncryptWithPasswordCheck = True
        Dim results As New List(Of Boolean)
        AddHandler crypto.PasswordValidation, Sub(sender, e) results.Add(e.Valid)
        Dim cipher As String = crypto.Encrypt("Checked text", "right key")
        Assert.Equal("Checked text", crypto.Decrypt(cipher, "right key"))
        Assert.Equal(New Boolean() {True}, results.ToArray())
    End Sub

    <Fact>
    Public Sub AOneWayStreamIsEncryptedWithItsPasswordCheck()
        Dim crypto As New ezCrypto()
        crypto.EncryptWithPasswordCheck = True
        Dim results As New List(Of Boolean)
        AddHandler crypto.PasswordValidation, Sub(sender, e) results.Add(e.Valid)
        Dim plain As Byte() = Encoding.ASCII.GetBytes(Text)
        Dim packed As New MemoryStream
        ' leaveOpen True keeps packed usable after the GZipStream is disposed, and that disposal
        ' is what flushes the compressed data. The stream is then rewound for reading.
        Using z As New IO.Compression.GZipStream(packed, IO.Compression.CompressionMode.Compress, True)
            z.Write(plain, 0, plain.Length)
        End Using
        packed.Position = 0
        Dim encrypted As New MemoryStream
        ' A decompressing GZipStream can only be read forward and cannot seek or report its
        ' length. This checks that encryption with a password check works from such a source.
        Assert.True(crypto.Encrypt(New IO.Compression.GZipStream(packed, IO.Compression.CompressionMode.Decompress), encrypted, "stream key"))
        Dim decrypted As New MemoryStream
        Assert.True(crypto.Decrypt(New MemoryStream(encrypted.ToArray()), decrypted, "stream key"))
        Assert.Equal(plain, decrypted.ToArray())
        Assert.Equal(New Boolean() {True}, results.ToArray())
    End Sub

    <Fact>
    Public Sub AsyncFileRunsRaiseProcessCompleted()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            ' plain(100000) declares an upper bound, so the array holds 100001 bytes. The fixed
            ' seed 5 makes the data the same on every run.
            Dim plain(100000) As Byte
            Call New Random(5).NextBytes(plain)
            File.WriteAllBytes(Path.Combine(folder, "plain"), plain)
            Dim crypto As New ezCrypto(AlgorithmTypes.BlowFish)
            ' An AutoResetEvent returns to unsignaled after each successful wait, so this one
            ' event gates both runs. Decryption starts only after the cipher file is complete.
            Dim done As New Threading.AutoResetEvent(False)
            Dim keys As New List(Of Object)
            Dim percents As New List(Of Integer)
            AddHandler crypto.ProcessCompleted, Sub(sender, e)
                                                    keys.Add(e.Key)
                                                    done.Set()
                                                End Sub
            AddHandler crypto.PercentComplete, Sub(sender, e) percents.Add(e.Percent)
            crypto.EncryptAsync(Path.Combine(folder, "plain"), Path.Combine(folder, "cipher"), "async key", True, "enc")
            Assert.True(done.WaitOne(30000))
            crypto.DecryptAsync(Path.Combine(folder, "cipher"), Path.Combine(folder, "back"), "async key", True, "dec")
            Assert.True(done.WaitOne(30000))
            ' The last argument of each async call comes back as e.Key, so the keys must appear in
            ' the order the runs were started.
            Assert.Equal(New Object() {"enc", "dec"}, keys.ToArray())
            Assert.Contains(100, percents)
            Assert.Equal(plain, File.ReadAllBytes(Path.Combine(folder, "back")))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Adler32OfAText()
        Assert.Equal(&H11E60398, Adler32.AdlerString("Wikipedia"))
        ' The stream overload reads 9 bytes from offset 2, skipping the leading xx, so it must
        ' give the same checksum as the bare word.
        Assert.Equal(&H11E60398, Adler32.Adler(New MemoryStream(Encoding.ASCII.GetBytes("xxWikipedia")), 2, 9))
    End Sub
End Class

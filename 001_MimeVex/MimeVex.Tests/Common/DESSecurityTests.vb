Imports MimeVex.Common

Public Class DESSecurityTests
    <Fact>
    Public Sub EncryptThenDecryptGivesTheText()
        Dim des As New DESSecurity()
        ' Non-ASCII letters check that the text encoding survives encryption and decryption.
        des.InputString = "Grüße, MimeVex"
        des.EncryptKey = "12345678abc"
        des.DesEncrypt()
        Assert.NotEqual("Grüße, MimeVex", des.OutString)
        Dim back As New DESSecurity()
        back.InputString = des.OutString
        ' The test expects "12345678abc" to encrypt and "12345678" to decrypt the same text, so
        ' only the key's first eight characters take part.
        back.DecryptKey = "12345678"
        back.DesDecrypt()
        Assert.Equal("Grüße, MimeVex", back.OutString)
    End Sub

    <Fact>
    Public Sub ShortKeyIsReportedInNoteMessage()
        Dim des As New DESSecurity()
        des.InputString = "x"
        des.EncryptKey = "short"
        des.DesEncrypt()
        ' A five-character key is reported through NoteMessage rather than by an exception.
        Assert.False(String.IsNullOrEmpty(des.NoteMessage))
    End Sub

    <Fact>
    Public Sub MD5GivesHex()
        ' This is the standard MD5 test vector for "abc"; lowering the case accepts either hex
        ' case.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", New DESSecurity().MD5Encrypt("abc").ToLowerInvariant())
    End Sub

    <Fact>
    Public Sub AmountInWordsUsesFinancialNumerals()
        ' 1234.56 becomes thousands, hundreds, tens and units of yuan, then jiao and fen.
        Assert.Equal("壹仟贰佰叁拾肆元伍角陆分", DESSecurity.CurrToUpperCase(1234.56D))
        ' The second form writes each digit's numeral and drops the decimal point and the units.
        Assert.Equal("壹贰叁肆伍陆", DESSecurity.CurrToUpperCase2(1234.56D))
        ' An amount this large yields a message string instead of numerals.
        Assert.Equal("Money is too large", DESSecurity.CurrToUpperCase(123456789.01D))
    End Sub

    <Fact>
    Public Sub FileRoundTrip()
        ' A GUID-named temp folder keeps runs apart, and the Finally block removes it even when an
        ' assert fails.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            File.WriteAllText(Path.Combine(folder, "plain.txt"), "file body")
            Dim des As New DESSecurity()
            des.EncryptKey = "12345678"
            des.InputFilePath = Path.Combine(folder, "plain.txt")
            des.OutFilePath = Path.Combine(folder, "cipher.bin")
            des.FileDesEncrypt()
            Dim back As New DESSecurity()
            back.DecryptKey = "12345678"
            back.InputFilePath = Path.Combine(folder, "cipher.bin")
            back.OutFilePath = Path.Combine(folder, "back.txt")
            back.FileDesDecrypt()
            Assert.Equal("file body", File.ReadAllText(Path.Combine(folder, "back.txt")))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class

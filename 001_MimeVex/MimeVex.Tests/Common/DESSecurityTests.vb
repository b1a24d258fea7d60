Imports MimeVex.Common

Public Class DESSecurityTests
    <Fact>
    Public Sub EncryptThenDecryptGivesTheText()
        Dim des As New DESSecurity()
        des.InputString = "Grüße, MimeVex"
        des.EncryptKey = "12345678abc"
        des.DesEncrypt()
        Assert.NotEqual("Grüße, MimeVex", des.OutString)
        Dim back As New DESSecurity()
        back.InputString = des.OutString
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
        Assert.False(String.IsNullOrEmpty(des.NoteMessage))
    End Sub

    <Fact>
    Public Sub MD5GivesHex()
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", New DESSecurity().MD5Encrypt("abc").ToLowerInvariant())
    End Sub
End Class

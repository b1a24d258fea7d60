Imports System.Diagnostics
Imports System.Text
Imports Build = MimeVex.Mail.Message.Build
Imports Parse = MimeVex.Mail.Message.Parse

Public Class MessageTests

    ''' <summary>
    ''' The saved bytes are decoded as UTF-8 so tests can search the message text and reparse it.
    ''' </summary>
    Private Shared Function Save(ByVal m As Build.EmailMessage) As String
        Dim ms As New MemoryStream
        m.SaveMessage(ms)
        Return Encoding.UTF8.GetString(ms.ToArray())
    End Function

    Private Shared Function Reparse(ByVal text As String) As Parse.EmailMessage
        Return New Parse.EmailMessage(New MemoryStream(Encoding.UTF8.GetBytes(text)))
    End Function

    ''' <summary>
    ''' Every file gets its own GUID-named directory, so the file keeps its exact name and calls
    ''' never collide.
    ''' </summary>
    Private Shared Function TempFile(ByVal name As String, ByVal data As Byte()) As String
        Dim d As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Dim f As String = Path.Combine(d, name)
        File.WriteAllBytes(f, data)
        Return f
    End Function

    <Fact>
    Public Sub ComposedMessageSavesAndParsesBack()
        ' 100 + 1 + 100 = 201 characters, well over the 78-character limit asserted below, so the
        ' builder must wrap the line; the "=" in the middle has to be escaped as well.
        Dim longLine As String = New String("a"c, 100) & "=" & New String("b"c, 100)
        ' A body line that starts with a dot is expected in the output as "=2Edot", with the dot
        ' written as its quoted-printable hex code.
        Dim m As New Build.EmailMessage("to@example.test", "from@example.test", "Grüße", "Hello" & vbCrLf & ".dot" & vbCrLf & longLine, Build.BodyPartFormat.Plain)
        ' The comma in the display name requires quoting in the header; the parsed CC name must
        ' come back whole.
        m.Recipients.Add("cc@example.test", "Carl, Jr.", MimeVex.Mail.Message.RecipientType.CC)
        m.From.Name = "Fröm"
        m.BodyParts.Add("<p>Hi <img src=""cid:logo""></p>", Build.BodyPartFormat.HTML)
        ' 1000 bytes cycling through 0 to 255 cover every byte value, so the attachment round trip
        ' checks that no byte is altered.
        Dim data(999) As Byte
        For i As Integer = 0 To data.Length - 1
            data(i) = CByte(i Mod 256)
        Next
        m.Attachments.Add(New Build.Attachment(TempFile("data.bin", data)))
        ' The inline item with content ID "logo" is the one the HTML's cid:logo points at.
        m.BodyPartItems.Add(TempFile("logo.png", New Byte() {1, 2, 3}), "logo")
        m.CustomHeaders.Add("X-Test", "yes")

        Dim text As String = Save(m)
        Assert.Contains("x-sender: <from@example.test>", text)
        Assert.Contains("x-receiver: <to@example.test>", text)
        Assert.Contains("X-Test: yes", text)
        ' The expected nesting: plain and HTML bodies form multipart/alternative, the inline image
        ' adds multipart/related, and the attachment adds multipart/mixed.
        Assert.Contains("multipart/mixed", text)
        Assert.Contains("multipart/related", text)
        Assert.Contains("multipart/alternative", text)
        Assert.Contains("Content-ID: <logo>", text)
        Assert.Contains(vbCrLf & "=2Edot" & vbCrLf, text)
        ' Every line of the saved message, headers included, must be at most 78 characters.
        For Each line As String In text.Split(New String() {vbCrLf}, StringSplitOptions.None)
            Assert.True(line.Length <= 78, line)
        Next

        Dim p As Parse.EmailMessage = Reparse(text)
        Assert.Equal("Grüße", p.Subject)
        Assert.Equal("from@example.test", p.From(0).Email)
        Assert.Equal("Fröm", p.From(0).Name)
        Assert.Equal("Carl, Jr.", p.CC(0).Name)
        Assert.Equal(2, p.BodyParts.Count)
        ' TrimEnd allows the parser to keep a trailing line break after the body.
        Assert.Equal("Hello" & vbCrLf & ".dot" & vbCrLf & longLine, p.BodyParts(0).BodyText.TrimEnd())
        Assert.Equal(Parse.BodyPartFormat.HTML, p.BodyParts(1).Format)
        Dim found As Boolean = False
        For i As Integer = 0 To p.Attachments.Count - 1
            If p.Attachments(i).Filename = "data.bin" Then
                Dim out As New MemoryStream
                Dim decoded As Boolean
                ' The second argument returns whether the attachment was decoded from its transfer
                ' encoding.
                p.Attachments(i).Save(out, decoded)
                Assert.True(decoded)
                Assert.Equal(data, out.ToArray())
                found = True
            End If
        Next
        Assert.True(found)

        ' The parsed message turns back into one that can be sent or saved again.
        Dim again As Parse.EmailMessage = Reparse(Save(p.toBuildMessage()))
        Assert.Equal("Grüße", again.Subject)
        Assert.Equal("Carl, Jr.", again.CC(0).Name)
        Assert.Equal(2, again.BodyParts.Count)
        Assert.Equal(p.Attachments.Count, again.Attachments.Count)
    End Sub

    <Fact>
    Public Sub ZippedAttachmentsGoInOneZipPart()
        Dim m As New Build.EmailMessage("to@example.test", "from@example.test", "zip", "body", Build.BodyPartFormat.Plain)
        m.Attachments.Add(New Build.Attachment(TempFile("a.txt", Encoding.ASCII.GetBytes("first"))))
        ' The second attachment comes from a stream with an explicit name, so the zip handles both
        ' file and stream sources.
        m.Attachments.Add(New Build.Attachment(New MemoryStream(Encoding.ASCII.GetBytes("second")), "b.txt"))
        m.ZipAttachments = True
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".eml")
        m.SaveMessage(file)

        Dim p As New Parse.EmailMessage(New FileStream(file, FileMode.Open, FileAccess.Read))
        ' With ZipAttachments set, both files end up in a single attachment named
        ' zippedAttachment.zip.
        Assert.Equal(1, p.Attachments.Count)
        Assert.Equal("zippedAttachment.zip", p.Attachments(0).Filename)
        Dim zip As New MemoryStream
        p.Attachments(0).Save(zip, False)
        zip.Position = 0
        Dim names As New List(Of String)
        ' Entries are read in order; each StreamReader reads the current entry to its end, so the
        ' expected order matches the order the attachments were added.
        Using z As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(zip)
            Dim e As ICSharpCode.SharpZipLib.Zip.ZipEntry = z.GetNextEntry()
            While e IsNot Nothing
                names.Add(e.Name & ":" & New StreamReader(z).ReadToEnd())
                e = z.GetNextEntry()
            End While
        End Using
        Assert.Equal(New String() {"a.txt:first", "b.txt:second"}, names.ToArray())
    End Sub

    <Fact>
    Public Sub ImportedHtmlBodyEmbedsLocalImages()
        Dim img As String = TempFile("pic.gif", New Byte() {71, 73, 70})
        Dim html As String = Path.Combine(Path.GetDirectoryName(img), "page.html")
        ' The relative image path resolves next to the HTML file and gets embedded; the absolute
        ' http image must stay a plain link.
        File.WriteAllText(html, "<html><img src=""pic.gif""><img src=""http://example.test/x.gif""></html>")
        Dim m As New Build.EmailMessage()
        m.Recipients.Add("to@example.test")
        m.From.Email = "from@example.test"
        m.ImportBody(html, Build.BodyPartFormat.HTML, Build.ImportBodyFlags.EmbedImages)
        ' Only the local image becomes an inline item.
        Assert.Equal(1, m.BodyPartItems.Count)
        Dim cid As String = m.BodyPartItems(0).ContentID
        ' The embedded image's src is rewritten to point at the item's generated content ID.
        Assert.Contains("src=""cid:" & cid & """", m.BodyParts(0).Body)
        Assert.Contains("http://example.test/x.gif", m.BodyParts(0).Body)

        Dim p As Parse.EmailMessage = Reparse(Save(m))
        ' The cid reference must survive saving and reparsing.
        Assert.Contains("cid:" & cid, p.BodyParts(0).BodyText)
    End Sub

    <Fact>
    Public Sub ParsesHeadersEncodingsAndTimestamps()
        ' The To header is folded (its continuation line begins with a space), the subject mixes
        ' two encoded words with plain text, and the parts cover a quoted-printable soft break,
        ' uuencode and 8bit.
        Dim raw As String = String.Join(vbCrLf, New String() {
            "Received: from a.example.test by b.example.test; Mon, 14 Dec 2026 10:00:00 +0100",
            "From: ""Doe, John"" <john@example.test>",
            "To: =?utf-8?B?SsO8cmdlbg==?= <j@example.test>, plain@example.test,",
            " =?iso-8859-1?Q?Ren=E9?= <rene@example.test>",
            "Subject: =?utf-8?Q?caf=C3=A9?= =?utf-8?Q?_au_lait?= and more",
            "Date: Mon, 14 Dec 2026 10:00:01 +0100",
            "MIME-Version: 1.0",
            "Content-Type: multipart/mixed; boundary=""XX""",
            "",
            "--XX",
            "Content-Type: text/plain; charset=utf-8",
            "Content-Transfer-Encoding: quoted-printable",
            "",
            "caf=C3=A9 =",
            "soft",
            "--XX",
            "Content-Type: application/octet-stream; name=""u.txt""",
            "Content-Transfer-Encoding: x-uuencode",
            "Content-Disposition: attachment; filename=""u.txt""",
            "",
            "begin 644 u.txt",
            "#8V%T",
            "`",
            "end",
            "--XX",
            "Content-Type: text/plain; name=""e.txt""",
            "Content-Transfer-Encoding: 8bit",
            "Content-Disposition: attachment; filename=""e.txt""",
            "",
            "eight",
            "--XX--",
            ""})
        Dim p As Parse.EmailMessage = Reparse(raw)
        ' Whitespace between adjacent encoded words is dropped, and "_" in Q encoding is a space,
        ' so the two words join into "café au lait" before the plain " and more".
        Assert.Equal("café au lait and more", p.Subject)
        ' An incomplete encoded-word marker stays as it stands.
        Assert.Equal("1+1=?", Reparse("Subject: 1+1=?" & vbCrLf & vbCrLf & "x").Subject)
        Assert.Equal("a=?b", Reparse("Subject: a=?b" & vbCrLf & vbCrLf & "x").Subject)
        Assert.Equal("Doe, John", p.From(0).Name)
        ' Three addresses are expected even though the header spans two lines and the second
        ' address has no display name.
        Assert.Equal(3, p.To.Count)
        Assert.Equal("Jürgen", p.To(0).Name)
        Assert.Equal("plain@example.test", p.To(1).Email)
        Assert.Equal("René", p.To(2).Name)
        ' The date keeps its wall-clock time as written (10:00:01), and the +0100 offset is
        ' reported separately in TimeZoneBias.
        Assert.Equal(New DateTime(2026, 12, 14, 10, 0, 1), p.Date.Date)
        Assert.Equal("+0100", p.Date.TimeZoneBias)
        ' The single Received header yields one timestamp.
        Assert.Equal(1, p.Timestamps.Count)
        ' The line "caf=C3=A9 =" ends in a soft break, so it joins "soft" with no line break in
        ' between.
        Assert.Equal("café soft", p.BodyParts(0).BodyText.TrimEnd())
        Dim names As New Dictionary(Of String, String)
        For i As Integer = 0 To p.Attachments.Count - 1
            Dim out As New MemoryStream
            Dim decoded As Boolean
            p.Attachments(i).Save(out, decoded)
            Assert.True(decoded, p.Attachments(i).Filename)
            names(p.Attachments(i).Filename) = Encoding.ASCII.GetString(out.ToArray()).TrimEnd()
        Next
        Assert.Equal("cat", names("u.txt"))
        Assert.Equal("eight", names("e.txt"))
    End Sub

    <Fact>
    Public Sub QuotedPrintableBodyEndingInSoftBreakGetsNoStrayByte()
        ' The body's last line ends in "=" with nothing after it; the soft break must add no byte
        ' at all.
        Dim p As Parse.EmailMessage = Reparse(String.Join(vbCrLf, New String() {
            "From: a@example.test", "To: b@example.test", "Subject: qp", "MIME-Version: 1.0",
            "Content-Type: text/plain; charset=utf-8", "Content-Transfer-Encoding: quoted-printable",
            "", "caf=C3=A9="}))
        Assert.Equal("café", p.BodyParts(0).BodyText)
    End Sub

    <Fact>
    Public Sub NonMimeUuencodedFileWithEndInItsNameKeepsItsData()
        ' Without MIME, the uuencoded block sits inside the plain body; the file name contains
        ' "end", which must not be taken for the closing line, and the text around the block stays
        ' as the body.
        Dim raw As String = String.Join(vbCrLf, New String() {"From: a@example.test", "Subject: uu", "", "See attached.", "begin 644 legend.txt", "#8V%T", "`", "end", "Bye.", ""})
        Dim p As Parse.EmailMessage = Reparse(raw)
        Dim out As New MemoryStream
        Dim decoded As Boolean
        p.Attachments(0).Save(out, decoded)
        Assert.Equal("cat", Encoding.ASCII.GetString(out.ToArray()).TrimEnd())
        Assert.Equal("See attached." & vbCrLf & "Bye.", p.BodyParts(0).BodyText.TrimEnd())
    End Sub
End Class

Public Class ImportFromUriTests

    <Fact>
    Public Sub ImportedPageGetsAbsoluteLinks()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "page.html"), "<a href=""/top.html"">t</a><img src=""img/a.gif""><a href=""http://example.test/x"">x</a> Grüße", Encoding.UTF8)
        Dim server As Process = StartPeer("/usr/bin/python3", "-m http.server 10080 --bind 127.0.0.1 --directory " & dir, 10080)
        Try
            Dim part As New Build.BodyPart
            ' The second argument is the base for relative links: "/top.html" becomes base +
            ' "/top.html", and "img/a.gif" becomes base + "/img/a.gif"; absolute links stay as
            ' they are.
            part.ImportFromURI("http://127.0.0.1:10080/page.html", "http://127.0.0.1:10080/base")
            Assert.Equal(Build.BodyPartFormat.HTML, part.Format)
            Assert.Contains("href=""http://127.0.0.1:10080/base/top.html""", part.Body)
            Assert.Contains("src=""http://127.0.0.1:10080/base/img/a.gif""", part.Body)
            Assert.Contains("href=""http://example.test/x""", part.Body)
            ' The file is written as UTF-8, so the import must decode non-ASCII text correctly.
            Assert.Contains("Grüße", part.Body)
        Finally
            StopPeer(server)
        End Try
    End Sub

    <Fact>
    Public Sub ImportedPageIsReadInTheCharsetTheServerNames()
        Dim port As Integer = FreePort()
        ServeOnce(port,
                  Sub(st)
                      Dim r As New StreamReader(st)
                      ' Reads request header lines until the blank line; in VB a Nothing string
                      ' equals "", so the loop also ends if the client closes the stream.
                      Do While r.ReadLine() <> ""
                      Loop
                      ' With a single-byte encoding, the byte count sent as Content-Length equals
                      ' the character count.
                      Dim page As Byte() = Encoding.GetEncoding("ISO-8859-1").GetBytes("<p>Grüße a+b</p>")
                      Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Type: text/html; charset=ISO-8859-1" & vbCrLf & "Content-Length: " & page.Length & vbCrLf & vbCrLf)
                      st.Write(head, 0, head.Length)
                      st.Write(page, 0, page.Length)
                  End Sub,
                  Sub()
                      Dim part As New Build.BodyPart
                      part.ImportFromURI("http://127.0.0.1:" & port & "/page.html", "http://127.0.0.1/")
                      ' The body must be decoded with the charset from the response header; "a+b"
                      ' also checks that "+" is not turned into a space.
                      Assert.Equal("<p>Grüße a+b</p>", part.Body)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ImportedPageKeepsLinksThatNeedNoBase()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' A mailto link, a fragment, a data URI and a protocol-relative URL all need no base, so
        ' the imported body must equal the page exactly.
        Dim page As String = "<a href=""mailto:ann@example.test"">m</a><a href=""#top"">t</a><img src=""data:image/gif;base64,R0lGODlh""><img src=""//cdn.example.test/b.gif"">"
        File.WriteAllText(Path.Combine(dir, "page.html"), page)
        Dim part As New Build.BodyPart
        ' The page is loaded through a file URI, so no HTTP server is needed for this case.
        part.ImportFromURI(New Uri(Path.Combine(dir, "page.html")).AbsoluteUri, "http://example.test/base")
        Assert.Equal(page, part.Body)
    End Sub
End Class

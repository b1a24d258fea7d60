Imports System.Net
Imports MimeVex.Common.Dns

''' <summary>
''' Joining the "NetworkPeers" collection gives these tests the shared DNS and mail peers, and
''' taking the fixture in the constructor makes xUnit start them before the first test here runs.
''' </summary>
<Collection("NetworkPeers")>
Public Class DnsClientTests
    Private ReadOnly peers As NetworkPeers

    Public Sub New(ByVal peers As NetworkPeers)
        Me.peers = peers
    End Sub

    ''' <summary>
    ''' Each call builds a new client aimed at the dnsmasq endpoint. The receive timeout of 5000
    ''' turns a missing answer into a failed test rather than a hang; the silent-server test below
    ''' uses 300 instead.
    ''' </summary>
    Private Shared Function Client() As DnsClient
        Dim c As New DnsClient(NetworkPeers.DnsServer)
        c.ReceiveTimeout = 5000
        Return c
    End Function

    ''' <summary>
    ''' Sends one question in class 1 (IN) with recursion desired, then reads the answer on the same
    ''' client. It returns the whole message, so tests can inspect the answer and additional
    ''' sections that Lookup does not expose.
    ''' </summary>
    Private Shared Function Query(ByVal name As String, ByVal type As UShort) As DnsMessage
        Using c As DnsClient = Client()
            Dim request As New DnsMessage
            request.RecursionDesired = True
            request.DnsQuestions.Add(New DnsQuestion(name, type, 1))
            c.Send(request)
            Return c.Receive()
        End Using
    End Function

    <Fact>
    Public Sub LookupGivesTheAddressAlsoThroughACname()
        Using c As DnsClient = Client()
            Assert.Equal(New IPAddress() {IPAddress.Parse("127.0.0.1")}, c.Lookup("mail.example.test"))
            Assert.Equal(New IPAddress() {IPAddress.Parse("127.0.0.1")}, c.Lookup("www.example.test"))
        End Using
    End Sub

    <Fact>
    Public Sub ReverseLookupGivesTheHostName()
        Using c As DnsClient = Client()
            Assert.Equal(New String() {"mail.example.test"}, c.ReverseLookup(IPAddress.Parse("127.0.0.1")))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownNameThrowsWithTheResponse()
        Using c As DnsClient = Client()
            ' Names under .test are answered locally, so an unknown one gets a definite negative
            ' answer rather than a timeout. The exception carries that response.
            Dim ex As DnsLookupException = Assert.Throws(Of DnsLookupException)(Sub() c.Lookup("nobody.test"))
            ' Response code 3 is the DNS name error: the name does not exist.
            Assert.Equal(3, ex.Response.ResponseCode)
        End Using
    End Sub

    <Fact>
    Public Sub MxAnswerIsParsedWithItsAdditionalAddress()
        ' Type 15 is MX. dnsmasq adds the exchange's A record to the additional section, which the
        ' asserts below read.
        Dim response As DnsMessage = Query("example.test", 15)
        Assert.True(response.Response)
        Dim mx As MXRecord = Assert.IsType(Of MXRecord)(Assert.Single(response.AnswerResourceRecords))
        ' dnsmasq compresses the owner and exchange names with pointers.
        Assert.Equal("example.test", mx.Name.ToString())
        Assert.Equal(10, CInt(mx.Preference))
        Assert.Equal("mail.example.test", mx.ExchangeName.ToString())
        Dim a As ARecord = Assert.IsType(Of ARecord)(Assert.Single(response.AdditionalResourceRecords))
        Assert.Equal("mail.example.test", a.Name.ToString())
        ' Address is numeric, so it goes through the Int64 IPAddress constructor before being
        ' compared with 127.0.0.1.
        Assert.Equal(IPAddress.Parse("127.0.0.1"), New IPAddress(CLng(a.Address)))
    End Sub

    <Fact>
    Public Sub RecordTypesAreParsed()
        ' The numbers are standard DNS type codes: 16 TXT, 6 SOA, 13 HINFO, 1 A, 28 AAAA. The
        ' records come from the --txt-record, --cname and --dns-rr options of the peer.
        Dim txt As TXTRecord = Assert.IsType(Of TXTRecord)(Query("example.test", 16).AnswerResourceRecords(0))
        Assert.Equal("v=spf1 -all", txt.Text.ToString())
        Dim soa As SOARecord = Assert.IsType(Of SOARecord)(Query("example.test", 6).AnswerResourceRecords(0))
        Assert.Contains("ns.example.test", soa.ToString())
        Assert.Contains("hostmaster.example.test", soa.ToString())
        Assert.Contains("7", soa.ToString())
        Dim hinfo As HINFORecord = Assert.IsType(Of HINFORecord)(Query("example.test", 13).AnswerResourceRecords(0))
        Assert.Contains("Linux", hinfo.ToString())
        ' Asking www for type 1 returns the CNAME first and then the target's A record, in that
        ' order.
        Dim cname As DnsMessage = Query("www.example.test", 1)
        Assert.Equal("mail.example.test", Assert.IsType(Of CNAMERecord)(cname.AnswerResourceRecords(0)).CanonicalName.ToString())
        Assert.IsType(Of ARecord)(cname.AnswerResourceRecords(1))
        ' A type without a class of its own keeps its raw data.
        Dim aaaa As NULLRecord = Assert.IsType(Of NULLRecord)(Query("example.test", 28).AnswerResourceRecords(0))
        Assert.Equal(IPAddress.Parse("2001:db8::1").GetAddressBytes(), aaaa.Data)
    End Sub

    ''' <summary>
    ''' Each row asks rr.example.test for one type and compares the record's whole ToString. The
    ''' text is the common header (name, type, class, ttl, rdata length) followed by the fields each
    ''' type decodes. SRV and KEY show only the header.
    ''' </summary>
    <Theory>
    <InlineData(7, "MB: name=rr.example.test, type=7, class=1, ttl=0, rdata length=17, madname=mb.example.test")>
    <InlineData(9, "MR: name=rr.example.test, type=9, class=1, ttl=0, rdata length=17, newname=mr.example.test")>
    <InlineData(14, "MINFO: name=rr.example.test, type=14, class=1, ttl=0, rdata length=32, rmailbx=r.example.test, emailbx=e.example.test")>
    <InlineData(17, "RP: name=rr.example.test, type=17, class=1, ttl=0, rdata length=33, mbox-dname=rp.example.test, txt-dname=t.example.test")>
    <InlineData(20, "ISDN: name=rr.example.test, type=20, class=1, ttl=0, rdata length=20, ISDN-address=150862028003217, sa=004")>
    <InlineData(33, "SRV: name=rr.example.test, type=33, class=1, ttl=0, rdata length=24")>
    <InlineData(25, "KEY: name=rr.example.test, type=25, class=1, ttl=0, rdata length=6")>
    Public Sub MoreRecordTypesAreParsed(ByVal type As Integer, ByVal expected As String)
        Dim response As DnsMessage = Query("rr.example.test", CUShort(type))
        Assert.Equal(expected, Assert.Single(response.AnswerResourceRecords).ToString())
    End Sub

    <Fact>
    Public Sub RecordsAfterOneWhoseDataIsNotConsumedAreFound()
        ' The ARecord moves only index; Create must still place the next record right.
        Dim message As New List(Of Byte)
        ' The message is parsed straight from bytes through the (data, offset, length)
        ' constructor, with no server involved.
        message.AddRange(New Byte() {0, 0, &H81, &H80, 0, 0, 0, 2, 0, 0, 0, 0})
        message.AddRange(New Byte() {1, AscW("a"c), 0, 0, 1, 0, 1, 0, 0, 0, 60, 0, 4, 10, 0, 0, 1})
        message.AddRange(New Byte() {&HC0, 12, 0, 12, 0, 1, 0, 0, 0, 60, 0, 3, 1, AscW("b"c), 0})
        Dim data As Byte() = message.ToArray()
        Dim parsed As New DnsMessage(data, 0, data.Length)
        ' Both records must come out intact. A wrong start for the second record would fail the
        ' PTR type check or its names.
        Assert.Equal("a", DirectCast(parsed.AnswerResourceRecords(0), ARecord).Name.ToString())
        Dim ptr As PTRRecord = Assert.IsType(Of PTRRecord)(parsed.AnswerResourceRecords(1))
        Assert.Equal("a", ptr.Name.ToString())
        Assert.Equal("b", ptr.PointerName.ToString())
    End Sub

    <Fact>
    Public Sub IsdnRecordWithoutSubAddressIsParsed()
        ' The sub-address is optional: here the data holds only the address "123".
        Dim message As New List(Of Byte)
        ' Built by hand because the fixture's ISDN record always carries a sub-address.
        message.AddRange(New Byte() {0, 0, &H81, &H80, 0, 0, 0, 1, 0, 0, 0, 0})
        message.AddRange(New Byte() {1, AscW("a"c), 0, 0, 20, 0, 1, 0, 0, 0, 60, 0, 4, 3, AscW("1"c), AscW("2"c), AscW("3"c)})
        Dim data As Byte() = message.ToArray()
        Dim parsed As New DnsMessage(data, 0, data.Length)
        ' The missing sub-address prints as an empty "sa=" at the end, not as an error.
        Assert.EndsWith("ISDN-address=123, sa=", Assert.Single(parsed.AnswerResourceRecords).ToString())
    End Sub

    <Fact>
    Public Sub BeginLookupRaisesLookupCompleted()
        Using c As DnsClient = Client()
            Dim done As New Threading.ManualResetEvent(False)
            Dim addresses As IPAddress() = Nothing
            ' The handler runs off the test thread. It stores the result before setting the event,
            ' so after WaitOne the test reads a filled array. The 10000 wait keeps a lost callback
            ' from hanging the run.
            AddHandler c.LookupCompleted, Sub(sender, e)
                                              addresses = c.EndLookup(e.AsyncResult)
                                              done.Set()
                                          End Sub
            c.BeginLookup("mail.example.test")
            Assert.True(done.WaitOne(10000))
            Assert.Equal(IPAddress.Parse("127.0.0.1"), Assert.Single(addresses))
        End Using
    End Sub

    <Fact>
    Public Sub BeginSendAndBeginReceiveRaiseTheirEvents()
        Using c As DnsClient = Client()
            Dim sent As New Threading.ManualResetEvent(False)
            Dim received As New Threading.ManualResetEvent(False)
            Dim response As DnsMessage = Nothing
            AddHandler c.SendCompleted, Sub(sender, e)
                                            c.EndSend(e.AsyncResult)
                                            sent.Set()
                                        End Sub
            AddHandler c.ReceiveCompleted, Sub(sender, e)
                                               response = c.EndReceive(e.AsyncResult)
                                               received.Set()
                                           End Sub
            Dim request As New DnsMessage
            request.DnsQuestions.Add(New DnsQuestion("example.test", 16, 1))
            ' The receive starts only once SendCompleted has fired, so the answer is awaited after
            ' the request has gone out.
            c.BeginSend(request)
            Assert.True(sent.WaitOne(10000))
            c.BeginReceive()
            Assert.True(received.WaitOne(10000))
            Assert.IsType(Of TXTRecord)(Assert.Single(response.AnswerResourceRecords))
        End Using
    End Sub

    <Fact>
    Public Sub SilentServerTimesOutAsDnsException()
        ' Nothing in the fixture listens on DnsPort + 1. The UDP send still succeeds, and only the
        ' short 300 receive timeout ends the wait, which must surface as a DnsException.
        Using c As New DnsClient(New IPEndPoint(IPAddress.Loopback, NetworkPeers.DnsPort + 1))
            c.ReceiveTimeout = 300
            Dim request As New DnsMessage
            request.DnsQuestions.Add(New DnsQuestion("example.test", 1, 1))
            c.Send(request)
            Assert.Throws(Of DnsException)(Function() c.Receive())
        End Using
    End Sub
End Class

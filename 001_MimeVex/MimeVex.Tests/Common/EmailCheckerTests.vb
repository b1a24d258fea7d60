Imports MimeVex.Common.EmailChecker

''' <summary>
''' Shares the running dnsmasq and SMTP peer with the DNS tests. xUnit runs classes in one
''' collection one after another, never in parallel.
''' </summary>
<Collection("NetworkPeers")>
Public Class EmailCheckerTests
    Private ReadOnly peers As NetworkPeers

    Public Sub New(ByVal peers As NetworkPeers)
        Me.peers = peers
    End Sub

    Private Shared Function Checker(ByVal level As EmailCheck) As EmailAddressChecker
        Dim c As New EmailAddressChecker()
        ' The DNS server is given as "host:port" because the peer listens on 15353, not 53.
        c.DnsServerAddresses = New String() {"127.0.0.1:" & NetworkPeers.DnsPort}
        c.Timeout = 5000
        c.EmailCheck = level
        Return c
    End Function

    <Fact>
    Public Sub KnownUserPassesEveryLevel()
        Assert.Equal(EmailCheckResult.NoErrors, Checker(EmailCheck.User).Check("known@example.test"))
    End Sub

    <Fact>
    Public Sub UnknownUserIsBadUserWithTheTranscript()
        Dim c As EmailAddressChecker = Checker(EmailCheck.User)
        ' The peer answers 550 for any other recipient. ErrorMessage then holds the SMTP exchange:
        ' the command sent and the server's reply.
        Assert.Equal(EmailCheckResult.BadUser, c.Check("nobody@example.test"))
        Assert.Contains("RCPT TO:<nobody@example.test>", c.ErrorMessage)
        Assert.Contains("550 5.1.1 unknown user", c.ErrorMessage)
        ' The domain level does not ask the mail server.
        Assert.Equal(EmailCheckResult.NoErrors, Checker(EmailCheck.Domain).Check("nobody@example.test"))
    End Sub

    <Fact>
    Public Sub DomainWithoutNameOrMailServersIsBadDomain()
        Dim c As EmailAddressChecker = Checker(EmailCheck.Domain)
        ' missing.test has no records at all; nomx.example.test has an address but no MX. Both
        ' count as BadDomain. ErrorMessage reflects the last call, the MX-less domain.
        Assert.Equal(EmailCheckResult.BadDomain, c.Check("a@missing.test"))
        Assert.Equal(EmailCheckResult.BadDomain, c.Check("a@nomx.example.test"))
        Assert.Equal("There are no mail servers configured for the domain.", c.ErrorMessage)
    End Sub

    <Fact>
    Public Sub SyntaxLevelNeedsNoServer()
        ' No DNS server or timeout is set: the Syntax level checks only the address text.
        Dim c As New EmailAddressChecker()
        c.EmailCheck = EmailCheck.Syntax
        Assert.Equal(EmailCheckResult.NoErrors, c.Check("someone@nowhere.test"))
        Assert.Equal(EmailCheckResult.BadSyntax, c.Check("someone.nowhere.test"))
        Assert.False(String.IsNullOrEmpty(c.ErrorMessage))
    End Sub

    <Fact>
    Public Sub BeginCheckRaisesCheckCompleted()
        Dim c As EmailAddressChecker = Checker(EmailCheck.User)
        Dim done As New Threading.ManualResetEvent(False)
        ' Starting from BadSyntax means a handler that never ran cannot pass as NoErrors.
        Dim result As EmailCheckResult = EmailCheckResult.BadSyntax
        AddHandler c.CheckCompleted, Sub(sender, e)
                                         result = c.EndCheck(e.AsyncResult)
                                         done.Set()
                                     End Sub
        c.BeginCheck("known@example.test")
        ' The wait is 20000, twice the DNS tests' wait, because this check runs DNS and then an
        ' SMTP dialogue.
        Assert.True(done.WaitOne(20000))
        Assert.Equal(EmailCheckResult.NoErrors, result)
    End Sub
End Class

Public Class MailboxTests
    <Fact>
    Public Sub NameAddressIsSplitIntoItsParts()
        ' Name-addr form: a display name, then the address in angle brackets. DisplayName is only
        ' checked to contain the name, while FullAddress must match the input exactly.
        Dim box As New Mailbox("John Doe <john.doe@example.test>")
        Assert.Equal("john.doe", box.LocalPart)
        Assert.Equal("example.test", box.DomainName)
        Assert.Contains("John Doe", box.DisplayName)
        Assert.Equal("John Doe <john.doe@example.test>", box.FullAddress)
    End Sub

    <Fact>
    Public Sub MalformedAddressesThrow()
        Assert.Throws(Of EmailCheckerException)(Function() New Mailbox("john.example.test"))
        Assert.Throws(Of EmailCheckerException)(Function() New Mailbox("john@"))
        ' An opening angle bracket with no closing one is rejected like the missing @ and the
        ' empty domain above.
        Assert.Throws(Of EmailCheckerException)(Function() New Mailbox("John <john@example.test"))
    End Sub

    <Fact>
    Public Sub StripCommentsRemovesCommentsAndSpace()
        Assert.Equal("john@example.test", Mailbox.StripComments("  john@example.test (John) "))
    End Sub

    <Fact>
    Public Sub StripCommentsKeepsTheAddressBetweenComments()
        Assert.Equal("john@example.test", Mailbox.StripComments("(work) john@example.test (home)"))
        ' Parenthesised comments may sit before and after the address and may nest; all of them
        ' and the surrounding spaces are dropped.
        Assert.Equal("john@example.test", Mailbox.StripComments("john@example.test (home (main))"))
    End Sub
End Class

Imports System.Diagnostics

''' <summary>
''' Starts dnsmasq (UDP 127.0.0.1:15353, no upstream) and an aiosmtpd peer (127.0.0.1:25, the port
''' the e-mail checker speaks to) for the DNS and e-mail checker tests, and stops both by pid.
''' </summary>
Public Class NetworkPeers
    Implements IDisposable

    ''' <summary>
    ''' A non-standard, unprivileged port for dnsmasq. The DNS and e-mail checker tests reach it
    ''' through DnsPort and DnsServer.
    ''' </summary>
    Public Const DnsPort As Integer = 15353
    Public Shared ReadOnly DnsServer As New System.Net.IPEndPoint(System.Net.IPAddress.Loopback, DnsPort)

    ''' <summary>
    ''' A GUID makes the folder unique to this fixture instance; it holds the dnsmasq pid file and
    ''' the SMTP handler module.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "mimevex-peers-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly processes As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' -k keeps dnsmasq in the foreground, so the started process is the server itself.
        ' --no-resolv with --local=/test/ answers every .test name locally, so unknown names get a
        ' name error instead of being forwarded. The remaining options define the records the
        ' tests query; --dns-rr supplies raw record data in hex for types with no option of their
        ' own.
        processes.Add(StartPeer("/usr/sbin/dnsmasq", "-k --no-resolv --no-hosts --listen-address=127.0.0.1 --bind-interfaces --port=" & DnsPort &
              " --user=root --pid-file=" & Path.Combine(folder, "dnsmasq.pid") & " --local=/test/" &
              " --mx-host=example.test,mail.example.test,10 --host-record=mail.example.test,127.0.0.1" &
              " --host-record=nomx.example.test,127.0.0.9 --txt-record=example.test,""v=spf1 -all""" &
              " --cname=www.example.test,mail.example.test" &
              " --dns-rr=example.test,6,026E73076578616D706C65047465737400" &
              "0A686F73746D6173746572076578616D706C65047465737400000000070000012C000000B400093A8000000E10" &
              " --dns-rr=example.test,13,03505350054C696E7578 --dns-rr=example.test,28,20010DB8000000000000000000000001" &
              " --dns-rr=rr.example.test,7,026D62076578616D706C65047465737400 --dns-rr=rr.example.test,9,026D72076578616D706C65047465737400" &
              " --dns-rr=rr.example.test,14,0172076578616D706C650474657374000165076578616D706C65047465737400" &
              " --dns-rr=rr.example.test,17,027270076578616D706C650474657374000174076578616D706C65047465737400" &
              " --dns-rr=rr.example.test,20,0F31353038363230323830303332313703303034" &
              " --dns-rr=rr.example.test,33,0000000513C403736970076578616D706C65047465737400 --dns-rr=rr.example.test,25,010003050102", DnsPort))
        File.WriteAllText(Path.Combine(folder, "rcpt.py"),
            "class Handler:" & vbLf &
            "    async def handle_RCPT(self, server, session, envelope, address, rcpt_options):" & vbLf &
            "        if address.lower() != 'known@example.test':" & vbLf &
            "            return '550 5.1.1 unknown user'" & vbLf &
            "        envelope.rcpt_tos.append(address)" & vbLf &
            "        return '250 OK'" & vbLf)
        ' PYTHONPATH points at the folder so that "-c rcpt.Handler" can import the module written
        ' just above.
        processes.Add(StartPeer("/usr/bin/env", "PYTHONPATH=" & folder & " /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 -c rcpt.Handler", 25))
    End Sub

    ''' <summary>
    ''' Each peer is stopped before the folder goes, so the pid file and module are not deleted
    ''' under a running process. Deletion errors are swallowed so that cleanup never fails a test
    ''' run.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In processes
            StopPeer(p)
        Next
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' Gives xUnit one NetworkPeers instance for every class in the "NetworkPeers" collection, disposed
''' after the last of them finishes.
''' </summary>
<CollectionDefinition("NetworkPeers")>
Public Class NetworkPeersCollection
    Implements ICollectionFixture(Of NetworkPeers)
End Class

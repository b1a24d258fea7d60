Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports MimeVex.Common.Dns

Namespace Common.EmailChecker
    ''' <summary>
    ''' Finds a domain's mail exchanges through DnsClient and asks one of them, over SMTP, whether
    ''' it takes mail for an address.
    ''' </summary>
    Friend Class MailServer

        ''' <summary>
        ''' The only port IsValidEmailAddress connects to.
        ''' </summary>
        Private Const SmtpPort As Integer = 25

        ' Addresses seen in the additional section of MX answers, and the DNS servers that gave
        ' them, so that New(hostName) can reach the exchange without the machine's resolver.
        Private Shared ReadOnly knownAddresses As New Dictionary(Of String, IPAddress)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Both caches are guarded by one lock taken on knownAddresses and use case-insensitive
        ''' host names. Entries are only added or overwritten.
        ''' </summary>
        Private Shared ReadOnly knownServers As New Dictionary(Of String, IPEndPoint())(StringComparer.OrdinalIgnoreCase)

        Private _hostName As String
        Private _fromEmailAddress As String
        ''' <summary>
        ''' In milliseconds. Used as the DNS receive timeout, the wait for the TCP connect, and the
        ''' socket send and receive timeouts.
        ''' </summary>
        Private _timeout As Integer = 60000
        ''' <summary>
        ''' Replaced at the start of each IsValidEmailAddress call, so SmtpTranscript shows only the
        ''' latest check.
        ''' </summary>
        Private _transcript As New StringBuilder

        Public Sub New(ByVal hostName As String)
            Me._hostName = hostName
        End Sub

        ''' <summary>
        ''' Queries the machine's configured DNS servers on port 53. An empty server list ends in a
        ''' DnsException.
        ''' </summary>
        Public Shared Function GetMailServerNames(ByVal domain As String, ByVal timeout As Integer) As String()
            Dim list As IPAddress() = DnsClient.DnsServerList
            Dim servers(list.Length - 1) As IPEndPoint
            For i As Integer = 0 To list.Length - 1
                servers(i) = New IPEndPoint(list(i), 53)
            Next
            Return GetMailServerNames(servers, domain, timeout)
        End Function

        ''' <summary>
        ''' Each server is an IPv4 literal, optionally followed by ":port".
        ''' </summary>
        Public Shared Function GetMailServerNames(ByVal dnsServers As String(), ByVal domain As String, ByVal timeout As Integer) As String()
            Dim servers(dnsServers.Length - 1) As IPEndPoint
            For i As Integer = 0 To dnsServers.Length - 1
                servers(i) = ParseEndPoint(dnsServers(i))
            Next
            Return GetMailServerNames(servers, domain, timeout)
        End Function

        Private Shared Function ParseEndPoint(ByVal text As String) As IPEndPoint
            text = text.Trim()
            Dim colon As Integer = text.LastIndexOf(":"c)
            If colon > 0 AndAlso text.IndexOf(":"c) = colon Then
                Return New IPEndPoint(IPAddress.Parse(text.Substring(0, colon)), Integer.Parse(text.Substring(colon + 1)))
            End If
            Return New IPEndPoint(IPAddress.Parse(text), 53)
        End Function

        Private Shared Function GetMailServerNames(ByVal servers As IPEndPoint(), ByVal domain As String, ByVal timeout As Integer) As String()
            If servers.Length = 0 Then Throw New DnsException("No DNS server is configured")

            Dim response As DnsMessage = Nothing
            Dim lastError As Exception = Nothing
            ' Tries the servers in order and stops at the first answer. A DnsLookupException means
            ' a server replied with an error code, so it is thrown at once. Other failures are
            ' kept and the next server is tried, and the last failure is thrown if none answers.
            For Each server As IPEndPoint In servers
                Try
                    response = Query(server, domain, timeout)
                    Exit For
                Catch ex As DnsLookupException
                    Throw
                Catch ex As Exception
                    lastError = ex
                End Try
            Next
            If response Is Nothing Then Throw lastError

            Dim records As New List(Of MXRecord)
            For Each record As ResourceRecord In response.AnswerResourceRecords
                If TypeOf record Is MXRecord Then records.Add(DirectCast(record, MXRecord))
            Next
            ' Puts the lowest preference first. List.Sort is not stable, so exchanges with equal
            ' preference may come in any order.
            records.Sort(Function(x, y) x.Preference.CompareTo(y.Preference))

            ' A records from the additional section let GetAddress skip a lookup. Each exchange
            ' also maps to the whole server list given, not only the server that answered.
            SyncLock knownAddresses
                For Each record As ResourceRecord In response.AdditionalResourceRecords
                    If TypeOf record Is ARecord Then
                        knownAddresses(record.Name.ToString()) = New IPAddress(CLng(DirectCast(record, ARecord).Address))
                    End If
                Next
                For Each record As MXRecord In records
                    knownServers(record.ExchangeName.ToString()) = servers
                Next
            End SyncLock

            ' With no MX answers the array is empty, not Nothing.
            Dim names(records.Count - 1) As String
            For i As Integer = 0 To records.Count - 1
                names(i) = records(i).ExchangeName.ToString()
            Next
            Return names
        End Function

        ''' <summary>
        ''' Sends one MX question with recursion desired, then receives once. Any response code
        ''' other than 0 becomes a DnsLookupException carrying the response.
        ''' </summary>
        Private Shared Function Query(ByVal server As IPEndPoint, ByVal name As String, ByVal timeout As Integer) As DnsMessage
            Using client As New DnsClient(server)
                client.ReceiveTimeout = timeout
                Dim request As New DnsMessage
                request.RecursionDesired = True
                request.DnsQuestions.Add(New DnsQuestion(name, DnsTypes.MX, DnsClasses.IN))
                client.Send(request)
                Dim response As DnsMessage = client.Receive()
                If response.ResponseCode <> 0 Then
                    Throw New DnsLookupException("Failed to lookup " & name & " (rcode " & response.ResponseCode & ")", response)
                End If
                Return response
            End Using
        End Function

        ''' <summary>
        ''' The exchange's address: from the MX answer's additional section, else a lookup on the
        ''' DNS servers that named it.
        ''' </summary>
        Private Function GetAddress() As IPAddress
            Dim address As IPAddress = Nothing
            Dim parsed As IPAddress = Nothing
            If IPAddress.TryParse(Me._hostName, parsed) Then Return parsed
            Dim servers As IPEndPoint() = Nothing
            SyncLock knownAddresses
                If knownAddresses.TryGetValue(Me._hostName, address) Then Return address
                knownServers.TryGetValue(Me._hostName, servers)
            End SyncLock
            If servers Is Nothing Then
                Dim list As IPAddress() = DnsClient.DnsServerList
                servers = New IPEndPoint() {New IPEndPoint(list(0), 53)}
            End If
            Using client As New DnsClient(servers(0))
                client.ReceiveTimeout = Me._timeout
                Dim addresses As IPAddress() = client.Lookup(Me._hostName)
                If addresses.Length > 0 Then Return addresses(0)
            End Using
            Throw New EmailCheckerException("The mail server " & Me._hostName & " has no address.")
        End Function

        ''' <summary>
        ''' Runs the greeting, HELO, MAIL FROM and RCPT TO in that order and returns False as soon
        ''' as a step gets an unexpected code. Only the RCPT reply decides the result, with 250 or
        ''' 251 counting as accepted.
        ''' </summary>
        Public Function IsValidEmailAddress(ByVal address As String) As Boolean
            Me._transcript = New StringBuilder
            Using client As New TcpClient(AddressFamily.InterNetwork)
                client.ReceiveTimeout = Me._timeout
                client.SendTimeout = Me._timeout
                ' The address is resolved before connecting, so DNS errors surface here. The
                ' connect waits at most Timeout milliseconds.
                Dim connect As IAsyncResult = client.BeginConnect(GetAddress(), SmtpPort, Nothing, Nothing)
                If Not connect.AsyncWaitHandle.WaitOne(Me._timeout) Then
                    Throw New EmailCheckerException("Timed out connecting to the mail server " & Me._hostName)
                End If
                client.EndConnect(connect)

                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim writer As New StreamWriter(stream, Encoding.ASCII)
                writer.NewLine = ControlChars.CrLf
                writer.AutoFlush = True

                If ReadReply(reader) <> 220 Then Return False
                If Command(writer, reader, "HELO " & System.Net.Dns.GetHostName()) <> 250 Then Return False
                ' A FromEmailAddress of Nothing concatenates as empty, which sends the null sender
                ' MAIL FROM:<>.
                If Command(writer, reader, "MAIL FROM:<" & Me._fromEmailAddress & ">") <> 250 Then Return False
                Dim code As Integer = Command(writer, reader, "RCPT TO:<" & address & ">")
                ' QUIT is sent whatever the RCPT result. An IOException there is ignored so the
                ' answer already received still stands.
                Try
                    Command(writer, reader, "QUIT")
                Catch ex As IOException
                End Try
                Return code = 250 OrElse code = 251
            End Using
        End Function

        ''' <summary>
        ''' Logs the command before sending it. The writer ends it with CRLF and flushes at once, so
        ''' the reply read next answers this command.
        ''' </summary>
        Private Function Command(ByVal writer As StreamWriter, ByVal reader As StreamReader, ByVal line As String) As Integer
            Me._transcript.Append(line).Append(ControlChars.CrLf)
            writer.WriteLine(line)
            Return ReadReply(reader)
        End Function

        ''' <summary>
        ''' Reads one reply, continuation lines included, and returns its code.
        ''' </summary>
        Private Function ReadReply(ByVal reader As StreamReader) As Integer
            Dim line As String
            Do
                line = reader.ReadLine()
                If line Is Nothing Then Throw New EmailCheckerException("The mail server " & Me._hostName & " closed the connection.")
                Me._transcript.Append(line).Append(ControlChars.CrLf)
            Loop While line.Length > 3 AndAlso line.Chars(3) = "-"c
            Dim code As Integer
            If line.Length < 3 OrElse Not Integer.TryParse(line.Substring(0, 3), code) Then Return 0
            Return code
        End Function

        Public Property FromEmailAddress() As String
            Get
                Return Me._fromEmailAddress
            End Get
            Set(ByVal value As String)
                Me._fromEmailAddress = value
            End Set
        End Property

        Public Property Timeout() As Integer
            Get
                Return Me._timeout
            End Get
            Set(ByVal value As Integer)
                Me._timeout = value
            End Set
        End Property

        ''' <summary>
        ''' Holds commands and replies alike, each ending in CRLF.
        ''' </summary>
        Public ReadOnly Property SmtpTranscript() As String
            Get
                Return Me._transcript.ToString()
            End Get
        End Property
    End Class
End Namespace

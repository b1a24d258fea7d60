Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Namespace Common.Dns
    ' A simple DNS client for resolving DNS names to IP addresses (Class A)
    ' and reverse lookups from IP addresses to DNS names (PTR).  This client
    ' uses UDP to send the DNS request datagram and to receive the DNS response
    ' datagram.  This class only sends and receives IP version 4 Class A
    ' addresses (IN-ADDR).
    ' 
    ' If a request datagram (in a call to Send) is larger than the mimum of
    ' the maximum transmission unit (MTU) of a network device on the
    ' network route to the DNS server, then the request datagram will be sent
    ' to the server in a fragmented datagram.  If the DNS service on the DNS
    ' server does not reassemble datagram fragments, then the oversize DNS
    ' request datagram will be ignored by the DNS server.
    Public Class DnsClient
        Implements IDisposable


#Region "Constants"


        ' DNS server constants.
        Private Const DefaultPort As Integer = 53
        ''' <summary>
        ''' In milliseconds, as the socket ReceiveTimeout option takes it. A reply slower than 30
        ''' seconds makes Receive fail with a DnsException.
        ''' </summary>
        Private Const DefaultReceiveTimeout As Integer = 30000
        Private Const DnsConfigDnsServerList As UInteger = 6
        ''' <summary>
        ''' Size of the receive buffer. A single response datagram must fit in it, so at most 32768
        ''' bytes are read per reply.
        ''' </summary>
        Private Const MaximumResponseLength As Integer = 32768
        Private Const REVERSE_LOOKUP_SUFFIX As String = "IN-ADDR.ARPA"


#End Region


#Region "Events"


        ' DNS client events.
        Public Event LookupCompleted As LookupCompletedEventHandler
        Public Event ReceiveCompleted As ReceiveCompletedEventHandler
        Public Event SendCompleted As SendCompletedEventHandler


#End Region


#Region "Member Variables"


        ' DNS server configuration.
        Private m_receiveTimeout As Integer = DefaultReceiveTimeout
        ''' <summary>
        ''' Fixed by the constructor. Every Send connects to this endpoint.
        ''' </summary>
        Private serverAddress As IPEndPoint
        ''' <summary>
        ''' Replaced by each Send and read by the next Receive, so one instance carries one request
        ''' and response exchange at a time.
        ''' </summary>
        Private m_socket As Socket

        ' Asyncronous callbacks are to be invoked on on this object
        ' such as a form. If the synchronizing object is not assigned
        ' then the event is invoked on a thread pool thread.
        Private m_synchronizingObject As ISynchronizeInvoke


#End Region


#Region "Delegates"


        Private Delegate Function LookupCallback(ByVal hostName As String) As IPAddress()
        Private Delegate Function ReceiveCallback() As DnsMessage
        Private Delegate Function ReverseLookupCallback(ByVal hostAddress As IPAddress) As String()
        Private Delegate Sub SendCallback(ByVal message As DnsMessage)


#End Region


#Region "Win32 API Declarations"


        ' This is a Win32 API function for getting network interface
        ' configuration.
        <DllImport("dnsapi.dll", EntryPoint:="DnsQueryConfig", CharSet:=CharSet.Auto)> _
        Private Shared Function DnsQueryConfig(ByVal Config As UInteger, _
         ByVal Flag As UInteger, _
         ByVal pwsAdapterName As String, _
         ByVal pReserved As UInteger, _
         ByVal pBuffer() As Byte, _
         ByRef BufferLength As UInteger) As Integer
        End Function


#End Region


#Region "Construstors"


        ' This constructor will instantiate a DNS client object using the
        ' first DNS server in the configured DNS server list.
        Public Sub New()

            ' Only the first configured server is used. The others are never tried here.
            Dim serverList As IPAddress() = DnsServerList

            If serverList Is Nothing OrElse serverList.Length = 0 Then

                Dim message As String = "No DNS server is configured"

                Dns.Trace(message)

                Throw New DnsException(message)
            End If

            serverAddress = New IPEndPoint(serverList(0), DefaultPort)

            If Dns.TraceEnabled Then
                Dns.Trace("DNS server: " & serverAddress.ToString())
            End If
        End Sub


        ' This constructor assigns the specified DNS server address.
        Public Sub New(ByVal serverAddress As IPAddress)
            ' 53 is the same port as DefaultPort.
            Me.New(New IPEndPoint(serverAddress, 53))
        End Sub


        ' This constructor assigns the specific DNS server address.
        Public Sub New(ByVal serverAddress As IPEndPoint)

            Me.serverAddress = serverAddress

            If Dns.TraceEnabled Then
                Dns.Trace("DNS server: " & serverAddress.ToString())
            End If
        End Sub

        ' This constructor will assign the specified DNS server address.
        Public Sub New(ByVal serverAddress As String)

            ' If the server address string is an IP address, then parse it into
            ' an IPAddress object; Otherwise, attempt to resolve the DNS server
            ' address.
            ' The first dns entry is not always a dns server, but we will use it anyhow.
            Dim hostAddress As IPAddress
            Try
                ' Any string that is not an address literal raises FormatException and falls
                ' through to name resolution.
                hostAddress = IPAddress.Parse(serverAddress)
            Catch ex As FormatException
                ' A resolution failure propagates as the framework's own exception, not a
                ' DnsException. Only the first resolved address is used.
                Dim hostEntry As IPHostEntry = System.Net.Dns.GetHostByName(serverAddress)
                hostAddress = hostEntry.AddressList(0)
            End Try


            Me.serverAddress = New IPEndPoint(hostAddress, DnsClient.DefaultPort)

            If Dns.TraceEnabled Then
                Dns.Trace("DNS server: " & Me.serverAddress.ToString())
            End If
        End Sub


#End Region


#Region "Standard Methods"


        ' Resolve a DNS host name into IP address(es) (Class A).
        Public Function BeginLookup(ByVal hostName As String) As IAsyncResult
            ' Without a callback of its own, completion raises LookupCompleted.
            Return MyClass.BeginLookup(hostName, Nothing)
        End Function

        Public Function BeginLookup(ByVal hostName As String, ByVal stateObject As Object) As IAsyncResult
            Return MyClass.BeginLookup(hostName, stateObject, AddressOf LookupAsyncCallback)
        End Function

        Public Function BeginLookup(ByVal hostName As String, _
         ByVal stateObject As Object, _
         ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim dnsClientCallback As LookupCallback
            dnsClientCallback = AddressOf Lookup
            ' BeginInvoke runs Lookup on a thread pool thread. Its exceptions surface when
            ' EndLookup is called.
            Return dnsClientCallback.BeginInvoke(hostName, asyncCallback, stateObject)
        End Function


        ' Receive a DNS response datagram from the DNS server.
        Public Function BeginReceive() As IAsyncResult
            Return BeginReceive(Nothing)
        End Function

        Public Function BeginReceive(ByVal stateObject As Object) As IAsyncResult
            Return BeginReceive(stateObject, AddressOf ReceiveAsyncCallback)
        End Function

        Public Function BeginReceive(ByVal stateObject As Object, _
         ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim dnsClientCallback As ReceiveCallback
            dnsClientCallback = AddressOf Receive
            Return dnsClientCallback.BeginInvoke(asyncCallback, stateObject)
        End Function


        ' Resolve a host IP address into DNS host name(s) (PTR).
        Public Function BeginReverseLookup(ByVal hostAddress As IPAddress) As IAsyncResult
            Return MyClass.BeginReverseLookup(hostAddress, Nothing)
        End Function

        Public Function BeginReverseLookup(ByVal hostAddress As IPAddress, _
         ByVal stateObject As Object) As IAsyncResult
            ' Reverse lookups complete through LookupAsyncCallback too, so they raise
            ' LookupCompleted. There is no separate reverse event.
            Return MyClass.BeginReverseLookup(hostAddress, stateObject, AddressOf LookupAsyncCallback)
        End Function

        Public Function BeginReverseLookup(ByVal hostAddress As IPAddress, _
         ByVal stateObject As Object, _
         ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim dnsClientCallback As ReverseLookupCallback
            dnsClientCallback = AddressOf ReverseLookup
            Return dnsClientCallback.BeginInvoke(hostAddress, asyncCallback, stateObject)
        End Function


        ' Send a DNS request datagram to the DNS server.
        Public Function BeginSend(ByVal dnsMessage As DnsMessage) As IAsyncResult
            Return MyClass.BeginSend(dnsMessage, Nothing)
        End Function

        Public Function BeginSend(ByVal dnsMessage As DnsMessage, _
         ByVal stateObject As Object) As IAsyncResult
            Return MyClass.BeginSend(dnsMessage, stateObject, AddressOf SendAsyncCallback)
        End Function

        Public Function BeginSend(ByVal dnsMessage As DnsMessage, _
         ByVal stateObject As Object, _
         ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim dnsClientCallback As SendCallback
            dnsClientCallback = AddressOf Send
            Return dnsClientCallback.BeginInvoke(dnsMessage, asyncCallback, stateObject)
        End Function


#End Region


#Region "Helper Methods"


        ' Build a DNS reverse lookup name (IN-ADDR) from a given host IP address.
        ' For example, given the host IP address of 98.4.134.211, return the reverse
        ' lookup DNS name of 211.134.4.98.IN-ADDR.ARPA.
        Public Shared Function CreateReverseLookupName(ByVal ipAddress As IPAddress) As String
            Dim lookupName As String

            If Dns.TraceEnabled Then
                Dns.Trace("Reverse lookup IP address: " & ipAddress.ToString)
            End If

            Dim reverseLookupNameBuilder As New StringBuilder
            ' Splitting on dots fits IPv4 text only. Each part gets a trailing dot, so the suffix
            ' is appended without one.
            Dim octets As String() = ipAddress.ToString.Split(New Char() {"."c})

            If Not octets Is Nothing AndAlso octets.Length > 0 Then

                For i As Integer = octets.Length - 1 To 0 Step -1

                    ' Write the octets in reverse order for the reverse lookup name.
                    reverseLookupNameBuilder.Append(octets(i))
                    reverseLookupNameBuilder.Append(".")

                Next
            End If

            reverseLookupNameBuilder.Append(REVERSE_LOOKUP_SUFFIX)
            lookupName = reverseLookupNameBuilder.ToString()

            If Dns.TraceEnabled Then
                Dns.Trace("Reverse lookup name: " & lookupName)
            End If

            Return lookupName
        End Function


#End Region


#Region "Dispose"


        ' Implement IDisposable.
        Public Sub Dispose() Implements IDisposable.Dispose

            If Not m_socket Is Nothing Then
                ' Only the socket of the most recent Send is closed. Setting the field to Nothing
                ' makes a second Dispose do nothing, and a later Send opens a new socket.
                m_socket.Close()
                m_socket = Nothing
            End If

        End Sub


#End Region


#Region "Lookups"


        Public Function EndLookup(ByVal asyncResult As IAsyncResult) As IPAddress()
            Dim dnsClientCallback As LookupCallback
            ' asyncResult must come from BeginLookup on this class. Otherwise the cast to the
            ' remoting AsyncResult or to LookupCallback fails.
            dnsClientCallback = CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, LookupCallback)
            Return dnsClientCallback.EndInvoke(asyncResult)
        End Function


        ''' <summary>
        ''' Synchronous. Send opens the socket that Receive reads from, so the two must run in that
        ''' order on this instance.
        ''' </summary>
        Public Function Lookup(ByVal hostName As String) As IPAddress()

            Dim ipAddresses As New ArrayList
            Dim message As String

            If Dns.TraceEnabled Then
                Dns.Trace("Lookup: " & hostName)
            End If

            ' Build the DNS question with a recursive request.
            Dim request As New DnsMessage
            request.OpCode = DnsOperationCodes.QUERY
            request.RecursionDesired = True
            request.DnsQuestions.Add(New DnsQuestion(hostName, DnsTypes.A, DnsClasses.IN))

            ' Send the DNS request.
            Send(request)

            ' Receive the DNS response.
            Dim dnsResponse As DnsMessage = Receive()

            ' Any response code other than NO_ERROR throws. The response travels with the
            ' exception for inspection.
            If dnsResponse.ResponseCode <> DnsResponseCodes.NO_ERROR Then
                message = "Failed to lookup " & hostName
                Dns.Trace(message)
                Dns.Trace(dnsResponse.ToString())
                Throw New DnsLookupException(message, dnsResponse)
            End If

            ' Convert the IP addresses in the DNS response to IP address strings.
            For Each record As ResourceRecord In dnsResponse.AnswerResourceRecords

                ' Only A records are kept and other answer types are skipped. An answer without
                ' any A record gives an empty array, not an error.
                If TypeOf record Is ARecord Then

                    Dim addressRecord As ARecord = CType(record, ARecord)
                    Dim address As IPAddress = New IPAddress(CType(addressRecord.Address, Long))

                    If Dns.TraceEnabled Then
                        Dns.Trace("IP Address: " & address.ToString)
                    End If

                    ipAddresses.Add(address)

                End If

            Next

            Return CType(ipAddresses.ToArray(GetType(IPAddress)), IPAddress())
        End Function


        Private Sub LookupAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnLookupCompleted(asyncResult)
        End Sub


        Private Sub OnLookupCompleted(ByVal asyncResult As IAsyncResult)

            ' This is the hidden backing field of the event. It is Nothing when no handler is
            ' attached, and then nothing is raised.
            If Not LookupCompletedEvent Is Nothing Then

                If Not m_synchronizingObject Is Nothing Then
                    ' BeginInvoke marshals the event to the synchronizing object's thread without
                    ' waiting. Otherwise handlers run on the thread pool thread that finished the
                    ' call.
                    m_synchronizingObject.BeginInvoke(LookupCompletedEvent, New Object() {Me, New LookupCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent LookupCompleted(Me, New LookupCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub


#End Region


#Region "Response Messages"


        Public Function EndReceive(ByVal asyncResult As IAsyncResult) As DnsMessage
            Dim dnsClientCallback As ReceiveCallback
            dnsClientCallback = CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, ReceiveCallback)
            Return dnsClientCallback.EndInvoke(asyncResult)
        End Function


        Private Sub OnReceiveCompleted(ByVal asyncResult As IAsyncResult)

            If Not ReceiveCompletedEvent Is Nothing Then

                If Not m_synchronizingObject Is Nothing Then
                    m_synchronizingObject.BeginInvoke(ReceiveCompletedEvent, New Object() {Me, New ReceiveCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent ReceiveCompleted(Me, New ReceiveCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub


        Public Function Receive() As DnsMessage

            Try
                ' A datagram longer than this buffer cannot be read whole.
                Dim bytes(MaximumResponseLength - 1) As Byte
                Dim count As Integer = m_socket.Receive(bytes, bytes.Length, SocketFlags.None)
                Dim index As Integer = 0

                Dns.TraceBytes("DNS Response:", bytes, count)

                ' index starts at 0 because the buffer holds only this datagram. count limits
                ' parsing to the bytes actually received.
                Return New DnsMessage(bytes, index, count)

            Catch e As DnsException

                ' DnsExceptions raised while parsing pass through unchanged. Any other failure,
                ' including a timeout or a Receive with no prior Send, is wrapped in a
                ' DnsException.
                Throw

            Catch e As Exception

                Throw New DnsException(e.Message, e)

            End Try
        End Function


        Private Sub ReceiveAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnReceiveCompleted(asyncResult)
        End Sub


#End Region


#Region "Reverse Lookups"


        Public Function EndReverseLookup(ByVal asyncResult As IAsyncResult) As String()
            Dim dnsClientCallback As ReverseLookupCallback
            dnsClientCallback = CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, ReverseLookupCallback)
            Return dnsClientCallback.EndInvoke(asyncResult)
        End Function


        Public Function ReverseLookup(ByVal hostAddress As IPAddress) As String()

            Dim hostNames As New ArrayList

            If Dns.TraceEnabled Then
                Dns.Trace("Reverse lookup: " & hostAddress.ToString())
            End If

            ' Create the DNS reverse lookup name.  For example, given the host
            ' address of 98.4.134.211, return the reverse lookup DNS name of
            ' 211.134.4.98.IN-ADDR.ARPA.
            Dim lookupName As String = CreateReverseLookupName(hostAddress)

            ' Build the DNS question with a recursive request.
            Dim request As New DnsMessage
            request.OpCode = DnsOperationCodes.QUERY
            request.RecursionDesired = True
            request.DnsQuestions.Add(New DnsQuestion(lookupName, DnsTypes.PTR, DnsClasses.IN))

            ' Send the DNS reverse lookup request.
            Send(request)

            ' Receive the DNS response.
            Dim dnsResponse As DnsMessage = Receive()

            If dnsResponse.ResponseCode <> DnsResponseCodes.NO_ERROR Then
                Throw New DnsLookupException("Failed to lookup " & lookupName, dnsResponse)
            End If

            ' Convert the names in the pointer records into host names.
            For Each record As ResourceRecord In dnsResponse.AnswerResourceRecords

                If TypeOf record Is PTRRecord Then

                    Dim pointerRecord As PTRRecord = CType(record, PTRRecord)
                    ' An answer may hold several PTR records, so every name is returned in answer
                    ' order.
                    Dim hostName As String = pointerRecord.PointerName.ToString()

                    If Dns.TraceEnabled Then
                        Dns.Trace("Host name: " & hostName)
                    End If

                    hostNames.Add(hostName)

                End If

            Next

            Return CType(hostNames.ToArray(GetType(String)), String())
        End Function


#End Region


#Region "Send Messages"


        Public Sub EndSend(ByVal asyncResult As IAsyncResult)
            Dim dnsClientCallback As SendCallback
            dnsClientCallback = CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, SendCallback)
            dnsClientCallback.EndInvoke(asyncResult)
        End Sub


        Private Sub OnSendCompleted(ByVal asyncResult As IAsyncResult)

            If Not SendCompletedEvent Is Nothing Then

                If Not m_synchronizingObject Is Nothing Then
                    m_synchronizingObject.BeginInvoke(SendCompletedEvent, New Object() {Me, New SendCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent SendCompleted(Me, New SendCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub


        Public Sub Send(ByVal dnsMessage As DnsMessage)

            Try

                ' Each request gets a new socket, which picks up the current ReceiveTimeout. The
                ' option is set before Connect, so the first Receive already honors it.
                If Not m_socket Is Nothing Then
                    m_socket.Close()
                End If
                m_socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                m_socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, m_receiveTimeout)
                ' Connecting a UDP socket fixes its default destination and makes it accept
                ' datagrams only from the server endpoint.
                m_socket.Connect(serverAddress)

                Dim bytes() As Byte = dnsMessage.ToByteArray()

                Dns.TraceBytes("DNS Request:", bytes, bytes.Length)

                m_socket.Send(bytes, SocketFlags.None)

            Catch e As DnsException

                Throw

            Catch e As Exception

                Throw New DnsException(e.Message, e)

            End Try
        End Sub


        Private Sub SendAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnSendCompleted(asyncResult)
        End Sub


#End Region


#Region "Properties"


        Public Shared ReadOnly Property DnsServerList() As IPAddress()

            Get
                ' A setting names the servers first (comma-separated IPv4 literals).
                Dim configured As String = System.Configuration.ConfigurationManager.AppSettings("MimeVex.Dns.Servers")
                If Not String.IsNullOrEmpty(configured) Then
                    Dim servers As New ArrayList
                    For Each part As String In configured.Split(","c)
                        If part.Trim().Length > 0 Then servers.Add(IPAddress.Parse(part.Trim()))
                    Next
                    Return CType(servers.ToArray(GetType(IPAddress)), IPAddress())
                End If
                Try
                    Dim bufferLength As UInteger = 0
                    Dim status As Integer

                    ' The first call passes no buffer to learn the required size in bufferLength.
                    ' The second call fills a buffer of exactly that size.
                    status = DnsQueryConfig(DnsConfigDnsServerList, 0, Nothing, 0, Nothing, bufferLength)

                    If status <> 0 Then

                        Dim message As String = "DnsQueryConfig returned " & status

                        Dns.Trace(message)

                        Throw New DnsException(message)
                    End If

                    Dim bytes(CInt(bufferLength) - 1) As Byte

                    status = DnsQueryConfig(DnsConfigDnsServerList, 0, Nothing, 0, bytes, bufferLength)

                    If status <> 0 Then

                        Dim message As String = "DnsQueryConfig returned " & status

                        Dns.Trace(message)

                        Throw New DnsException(message)
                    End If


                    Using reader As New BinaryReader(New MemoryStream(bytes))

                        ' The buffer holds a 32-bit count followed by that many 32-bit IPv4
                        ' addresses.
                        Dim ipAddressCount As UInteger = reader.ReadUInt32()

                        ' A count of 0 gives an empty array (upper bound -1) and the loop does not
                        ' run. An empty array is then returned rather than an error.
                        Dim ipAddresses As IPAddress() = New IPAddress(CInt(ipAddressCount) - 1) {}

                        For i As Long = 0 To ipAddressCount - 1L
                            ' Read little-endian, the first octet lands in the low byte of the
                            ' value, which is the order IPAddress(Long) expects.
                            ipAddresses(CInt(i)) = New IPAddress(CLng(reader.ReadUInt32()))

                            If Dns.TraceEnabled Then
                                Dns.Trace("Configured DNS Server: " & ipAddresses(CInt(i)).ToString())
                            End If
                        Next

                        Return ipAddresses

                    End Using

                Catch e As DnsException

                    Throw

                Catch e As DllNotFoundException

                    ' No dnsapi here: the nameserver lines of resolv.conf list the servers.
                    Dim servers As New ArrayList
                    If File.Exists("/etc/resolv.conf") Then
                        For Each line As String In File.ReadAllLines("/etc/resolv.conf")
                            Dim parts As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                            Dim address As IPAddress = Nothing
                            If parts.Length > 1 AndAlso parts(0) = "nameserver" AndAlso IPAddress.TryParse(parts(1), address) _
                             AndAlso address.AddressFamily = AddressFamily.InterNetwork Then servers.Add(address)
                        Next
                    End If
                    Return CType(servers.ToArray(GetType(IPAddress)), IPAddress())

                Catch e As Exception

                    ' Unexpected failures are traced in full before being wrapped.
                    Dns.Trace(e.ToString)
                    Throw New DnsException(e.Message, e)

                End Try
            End Get
        End Property


        ''' <summary>
        ''' In milliseconds. A new value takes effect at the next Send, which creates the socket. A
        ''' socket already open keeps its old value.
        ''' </summary>
        Public Property ReceiveTimeout() As Integer
            Get
                Return m_receiveTimeout
            End Get
            Set(ByVal Value As Integer)
                m_receiveTimeout = Value
            End Set
        End Property


        ''' <summary>
        ''' When set, completion events are raised through its BeginInvoke, for example on a form's
        ''' thread. When Nothing, they run on a thread pool thread.
        ''' </summary>
        Public Property SynchronizingObject() As ISynchronizeInvoke
            Get
                Return m_synchronizingObject
            End Get
            Set(ByVal Value As ISynchronizeInvoke)
                m_synchronizingObject = Value
            End Set
        End Property


#End Region

    End Class
End Namespace

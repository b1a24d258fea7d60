Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace Web.UI.Ftp.Proxy
    ''' <summary>
    ''' Trace output and address resolution for the proxy clients. Tracing is on when the
    ''' "MimeVex.Web.UI.Ftp.Proxy" switch is set in the application configuration.
    ''' </summary>
    Friend Module Proxy

        Private traceSwitch As New BooleanSwitch( _
            "MimeVex.Web.UI.Ftp.Proxy", "FTP Proxy Class Library")

        Public ReadOnly Property TraceEnabled() As Boolean
            Get
                Return traceSwitch.Enabled
            End Get
        End Property

        Public Sub Trace(ByVal text As String)

            If traceSwitch.Enabled Then ' Only trace if the trace switch is on.

                Diagnostics.Trace.WriteLine(text)
                Diagnostics.Trace.Flush()

            End If

        End Sub

        Public Sub TraceBytes(ByVal label As String, ByVal bytes() As Byte)
            TraceBytes(label, bytes, 0, bytes.Length)
        End Sub

        ''' <summary>
        ''' Writes the label and the bytes as hexadecimal pairs.
        ''' </summary>
        Public Sub TraceBytes(ByVal label As String, ByVal bytes() As Byte, ByVal index As Integer, ByVal count As Integer)
            If Not traceSwitch.Enabled Then Exit Sub

            Dim text As New StringBuilder(label)
            For position As Integer = index To index + count - 1
                text.Append(" ").Append(bytes(position).ToString("X2"))
            Next
            Trace(text.ToString())
        End Sub

        ''' <summary>
        ''' An IP literal is parsed without a lookup; a host name gives its first IPv4 address.
        ''' </summary>
        Public Function ResolveAddress(ByVal host As String) As IPAddress
            Dim address As IPAddress = Nothing
            If IPAddress.TryParse(host, address) Then Return address

            For Each candidate As IPAddress In Dns.GetHostAddresses(host)
                If candidate.AddressFamily = AddressFamily.InterNetwork Then Return candidate
            Next

            Dim errorMessage As String = "The host name " & host & " could not be resolved."
            Trace(errorMessage)
            Throw New ProxyException(errorMessage)
        End Function

        Public Function ResolveAddress(ByVal host As String, ByVal port As Integer) As IPEndPoint
            Return New IPEndPoint(ResolveAddress(host), port)
        End Function

    End Module
End Namespace

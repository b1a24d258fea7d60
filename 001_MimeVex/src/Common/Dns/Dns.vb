Imports System.Text

Namespace Common.Dns
    Friend Class Dns

        Private Const productName As String = "MimeVex.Common DNS Class Library"
        ''' <summary>
        ''' Set by the first ShowNagDialog call and never cleared.
        ''' </summary>
        Private Shared nagged As Boolean

        ''' <summary>
        ''' Off unless the switch named MimeVex.Common.Dns is enabled in the application's
        ''' configuration. Trace and TraceBytes both check it before writing.
        ''' </summary>
        Friend Shared traceSwitch As New BooleanSwitch( _
         "MimeVex.Common.Dns", "DNS Class Library")


        Public Shared Sub ShowNagDialog()

            ' nagged is shared, so this runs at most once per process and later calls return here.
            If nagged = True Then Exit Sub

            nagged = True

        End Sub

        Public Shared ReadOnly Property TraceEnabled() As Boolean
            Get
                Return traceSwitch.Enabled
            End Get
        End Property

        ''' <summary>
        ''' Flushes after each line so listeners receive the text immediately.
        ''' </summary>
        Public Shared Sub Trace(ByVal text As String)

            If traceSwitch.Enabled Then ' Only trace if the trace switch is on.

                Diagnostics.Trace.WriteLine(text)
                Diagnostics.Trace.Flush()

            End If

        End Sub

        ''' <summary>
        ''' Hex dump of the first count bytes, 16 to a line.
        ''' </summary>
        Public Shared Sub TraceBytes(ByVal label As String, ByVal bytes() As Byte, ByVal count As Integer)

            ' Returns before building any string, so hex dumps cost nothing while tracing is off.
            If Not traceSwitch.Enabled Then Exit Sub

            Dim builder As New StringBuilder(label)
            ' Math.Min stops a count larger than the buffer from reading past its end, and a count
            ' of zero or less leaves only the label. The newline comes before each group of 16, so
            ' count 20 gives the label, then a line of 16 bytes and a line of 4.
            For i As Integer = 0 To Math.Min(count, bytes.Length) - 1
                If i Mod 16 = 0 Then builder.Append(Environment.NewLine)
                builder.Append(bytes(i).ToString("X2")).Append(" "c)
            Next
            Trace(builder.ToString())

        End Sub

    End Class

    ''' <summary>
    ''' Base for DNS failures such as truncated names and compression loops, so callers can catch
    ''' them together.
    ''' </summary>
    Public Class DnsException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' Thrown when a response carries a response code other than NO_ERROR; the response travels
    ''' with it.
    ''' </summary>
    Public Class DnsLookupException
        Inherits DnsException

        Private m_response As DnsMessage

        ''' <summary>
        ''' Keeps the whole response so a caller can still read its code and sections after catching
        ''' the exception.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal response As DnsMessage)
            MyBase.New(message)
            m_response = response
        End Sub

        Public ReadOnly Property Response() As DnsMessage
            Get
                Return m_response
            End Get
        End Property
    End Class

    Public Enum DnsOperationCodes As UShort
        QUERY = 0
        IQUERY = 1
        STATUS = 2
    End Enum

    Public Enum DnsResponseCodes As UShort
        NO_ERROR = 0
        FORMAT_ERROR = 1
        SERVER_FAILURE = 2
        NAME_ERROR = 3
        NOT_IMPLEMENTED = 4
        REFUSED = 5
    End Enum

    ''' <summary>
    ''' The numeric values are the wire type codes. ResourceRecord.Create switches on raw numbers
    ''' and also handles codes not listed here.
    ''' </summary>
    Public Enum DnsTypes As UShort
        A = 1
        NS = 2
        CNAME = 5
        SOA = 6
        MB = 7
        MG = 8
        MR = 9
        NULL = 10
        PTR = 12
        HINFO = 13
        MINFO = 14
        MX = 15
        TXT = 16
    End Enum

    Public Enum DnsClasses As UShort
        [IN] = 1
        CS = 2
        CH = 3
        HS = 4
    End Enum

    ''' <summary>
    ''' The constructor is Friend, so only this assembly creates these arguments.
    ''' ReceiveCompletedEventArgs below has the same shape.
    ''' </summary>
    Public Class LookupCompletedEventArgs
        Inherits EventArgs

        Private _asyncResult As IAsyncResult

        Friend Sub New(ByVal asyncResult As IAsyncResult)
            Me._asyncResult = asyncResult
        End Sub

        Public ReadOnly Property AsyncResult() As IAsyncResult
            Get
                Return Me._asyncResult
            End Get
        End Property
    End Class

    Public Class ReceiveCompletedEventArgs
        Inherits EventArgs

        Private _asyncResult As IAsyncResult

        Friend Sub New(ByVal asyncResult As IAsyncResult)
            Me._asyncResult = asyncResult
        End Sub

        Public ReadOnly Property AsyncResult() As IAsyncResult
            Get
                Return Me._asyncResult
            End Get
        End Property
    End Class
End Namespace

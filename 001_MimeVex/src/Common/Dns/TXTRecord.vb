Imports System
Imports System.IO
Imports System.Text

Namespace Common.Dns
''' <summary>
''' The Text resource record is used to hold descriptive text.
''' </summary>
''' <remarks>
''' Format:<br/>
'''        +--+--+--+--+--+--+--+--+
'''    /                               /<br/>
'''    /                               /<br/>
'''    +--+--+--+--+--+--+--+--+<br/>
'''    TEXT-DATA                     One or more <character-string>s.
''' <br/>
''' TXT RRs are defined for use in order to make it possible to include textural information in the DNS.  The RR itself contains one or more strings.  TXT records can be created using DDNS [RFC2136].
'''</remarks>
'''
''' <example>
'''   TXT record:
'''     TXT: level=2, type=16, class=1, ttl=3600, rlength=41, rdata length=41, txt-data="v=spf1 a mx ptr include:_spf.google.com include:stop.mail.abuseat.org ~all".
''' </example>
Public Class TXTRecord
    Inherits ResourceRecord

#Region "Property"
    Private _text As DnsString
    Public Property [Text]() As DnsString
        Get
            Return Me._text
        End Get
        Set(ByVal value As DnsString)
            Me._text = value
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The header is read first. index and count are ByRef and shared with DnsString, so the text
    ''' is parsed from wherever the header read leaves them.
    ''' </summary>
    Public Sub New(ByVal bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
        MyBase.New(bytes, index, count)

        Me._text = New DnsString(bytes, index, count)
    End Sub
#End Region

#Region "Override Methods"
    ''' <summary>
    ''' Convert to byte array
    ''' </summary>
    ''' <returns>byte array</returns>
    Public Overrides Function ToByteArray() As Byte()
        ' Text must be set before calling. The parameterless constructor leaves it Nothing, which
        ' makes this line throw.
        Dim headerBytes As Byte() = MyBase.ToByteArray()
        Dim textBytes As Byte() = Me._text.ToByteArray()

        ' The array is sized to exactly the two parts, header first and then text. For example, 12
        ' header bytes and 42 text bytes give a 54-byte array (indexes 0 to 53), which the fixed
        ' MemoryStream fills completely.
        Dim messageBytes As Byte() = New Byte(headerBytes.Length + textBytes.Length - 1) {}
        Using writer As New BinaryWriter(New MemoryStream(messageBytes))
            writer.Write(headerBytes)
            writer.Write(textBytes)
        End Using

        Return messageBytes
    End Function

    ''' <summary>
    ''' Return a string that represents the current object.
    ''' </summary>
    ''' <returns>A string that represents the current object.</returns>
    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder
        sb.AppendFormat("TXT: {0}, txt-data={1}", MyBase.ToString(), Me._text.ToString())
        Return sb.ToString()

    End Function
#End Region

End Class
End Namespace

Imports System
Imports System.Text
Imports System.IO

Namespace Common.Dns
''' <summary>
''' The ISDN resource record is used to identify a network address for a DNS name. 
''' </summary>
''' <remarks>
''' Format:<br/>
'''+--+--+--+--+--+--+--+--+<br/>
'''/                               /<br/>
'''/                               /<br/>
'''+--+--+--+--+--+--+--+--+<br/>
'''ISDN-address                 <character-string><br/>
'''+--+--+--+--+--+--+--+--+<br/>
'''/                               /<br/>
'''/                               /<br/>
'''+--+--+--+--+--+--+--+--+<br/>
'''SA                            <character-string><br/>
'''+--+--+--+--+--+--+--+--+<br/>
''' <br/>
'''ISDN-address is a an address in the Integrated Services Digital Network (ISDN) numbering plan.<br/>
'''SA is optional sub-address.<br/>
''' </remarks>
''' <example>
'''    ISDN record:
'''    ISDN: level=4, type=20, class=1, ttl=0, rlength=12, rdata length=12, ISDN-address="RYX00V1X00000", SA="".
''' </example>
Friend Class ISDNRecord
    Inherits ResourceRecord

#Region "Propeties"
    Private _address As DnsString
    Public Property Address() As DnsString
        Get
            Return Me._address
        End Get
        Set(ByVal value As DnsString)
            Me._address = value
        End Set
    End Property

    Private _subAddress As DnsString
    Public Property SubAddress() As DnsString
        Get
            Return Me._subAddress
        End Get
        Set(ByVal value As DnsString)
            Me._subAddress = value
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Reading order is header, then address, then sub-address, all advancing the same ByRef index
    ''' and count. Reordering these reads would misparse the record.
    ''' </summary>
    Public Sub New(ByVal bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
        MyBase.New(bytes, index, count)

        Dim dataEnd As Integer = index + DataLength
        Me._address = New DnsString(bytes, index, count)
        ' The sub-address is optional: it is read only when the data holds more than the address,
        ' and is empty otherwise.
        If index < dataEnd Then
            Me._subAddress = New DnsString(bytes, index, count)
        Else
            Me._subAddress = New DnsString()
        End If

    End Sub


#End Region

#Region "Override Methods"

    ''' <summary>
    ''' Convert this object to byte array.
    ''' </summary>
    ''' <returns>byte array</returns>
    Public Overrides Function ToByteArray() As Byte()
        ' Address and SubAddress must both be set. The parameterless constructor leaves them
        ' Nothing, and this method then throws.
        Dim ary1 As Byte() = MyBase.ToByteArray
        Dim ary2 As Byte() = Me._address.ToByteArray()
        Dim ary3 As Byte() = Me._subAddress.ToByteArray()

        ' The length is the sum of the three parts. For example, 12 + 13 + 1 bytes give a 26-byte
        ' array (indexes 0 to 25), written in the same order the constructor reads.
        Dim ary As Byte() = New Byte(ary1.Length + ary2.Length + ary3.Length - 1) {}
        Using writer As New BinaryWriter(New MemoryStream(ary))
            writer.Write(ary1)
            writer.Write(ary2)
            writer.Write(ary3)
        End Using

        Return ary
    End Function

    ''' <summary>
    ''' Returns a String that represents the current Object.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
        Dim s As New StringBuilder
        s.AppendFormat("ISDN: {0}, ISDN-address={1}, sa={2}", _
            MyBase.ToString, Me._address.ToString, Me._subAddress.ToString)
        Return s.ToString()
    End Function

#End Region

End Class
End Namespace

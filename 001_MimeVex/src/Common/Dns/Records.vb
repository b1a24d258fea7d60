' Parses and re-serialises two DNS resource record kinds on top of ResourceRecord, which handles
' the shared header fields. Each parsing constructor first lets the base class read from the byte
' buffer, then reads any record-specific data. ToByteArray appends that data after the base bytes,
' and ToString puts the record kind in front of the base text. SRVRecord adds no fields of its
' own, while NSAPRecord carries one DnsString address.
Imports System

Imports System.IO
Imports System.Text

Namespace Common.Dns
    Friend Class SRVRecord
        Inherits ResourceRecord
        Public Sub New()
        End Sub

        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)

            Dim reader As New BinaryReader(New MemoryStream(bytes, index, count))
            If reader IsNot Nothing Then CType(reader, IDisposable).Dispose()
        End Sub

        Public Overrides Function ToByteArray() As Byte()
            Dim baseBytes() As Byte = MyBase.ToByteArray

            ' The copy has exactly the base length, so an SRV record serialises to the same bytes
            ' as its base record.
            Dim newBytes(baseBytes.Length - 1) As Byte
            Using newWriter As BinaryWriter = New BinaryWriter(New MemoryStream(newBytes))
                newWriter.Write(baseBytes)
            End Using

            Return newBytes
        End Function

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder
            sb.AppendFormat("SRV: {0}", MyBase.ToString())

            Return sb.ToString()
        End Function
    End Class

    Friend Class NSAPRecord
        Inherits ResourceRecord
        Private _address As DnsString

        Public Sub New()
        End Sub

        ''' <summary>
        ''' index and count are ByRef, so DnsString starts from whatever position and remaining
        ''' count the base constructor leaves in them.
        ''' </summary>
        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)

            _address = New DnsString(bytes, index, count)
        End Sub

        Public Overrides Function ToByteArray() As Byte()

            Dim baseBytes() As Byte = MyBase.ToByteArray
            ' _address is dereferenced here and in ToString, so it must be assigned when the
            ' parameterless constructor was used.
            Dim addrBytes() As Byte = _address.ToByteArray

            ' The buffer is sized exactly: base bytes, then address bytes. A 12-byte base and a
            ' 6-byte address give 18 bytes, with the address at offset 12.
            Dim newBytes(baseBytes.Length + addrBytes.Length - 1) As Byte
            Using newWriter As BinaryWriter = New BinaryWriter(New MemoryStream(newBytes))
                newWriter.Write(baseBytes)
                newWriter.Write(addrBytes)
            End Using

            Return newBytes
        End Function

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder
            sb.AppendFormat("NSAP: {0}, NSAP-address={1}", MyBase.ToString(), _address.ToString())

            Return sb.ToString()
        End Function

        Public Property Address() As DnsString
            Get
                Return _address
            End Get
            Set(ByVal Value As DnsString)
                _address = Value
            End Set
        End Property
    End Class

End Namespace ' MimeVex.Common.Dns

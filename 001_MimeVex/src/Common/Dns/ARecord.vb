' Represents a DNS A record: the base class handles the shared record header, and this class adds
' the 4-byte IPv4 address after it when parsing, serializing and printing.
Imports System
Imports System.Net
Imports System.IO
Imports System.Text

Namespace  Common.Dns
    Public Class ARecord
        Inherits ResourceRecord
        Private m_address As UInt32
        Private Const AddressLength As Integer = 4
        Public Sub New()
            MyBase.New()
            ' Nothing to do.
        End Sub
        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)
            ' Reading starts at index as it stands after the base constructor call, and index is
            ' then moved past the 4 address bytes for whatever is parsed next.
            Using br As New BinaryReader(New MemoryStream(bytes, index, count))
                ' ReadUInt32 is little-endian, so the first wire byte lands in the low byte, which
                ' IPAddress prints as the first octet: bytes C0 A8 00 01 become 192.168.0.1.
                m_address = br.ReadUInt32()
                index += AddressLength
            End Using
        End Sub
        Public Overrides Function ToByteArray() As Byte()
            Dim headerBytes() As Byte = MyBase.ToByteArray()
            ' Sized exactly for the header plus 4 address bytes, which BinaryWriter writes back in
            ' the order they were read.
            Dim messageBytes() As Byte = New Byte((headerBytes.Length + AddressLength) - 1) {}
            Using bw As New BinaryWriter(New MemoryStream(messageBytes))
                bw.Write(headerBytes)
                bw.Write(m_address)
            End Using
            Return messageBytes
        End Function
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder
            Dim addressText As String
            Try
                Dim ip As New IPAddress(m_address)
                addressText = ip.ToString
            Catch
                ' Falls back to eight hex digits if IPAddress rejects the value.
                addressText = m_address.ToString("X8")
            End Try
            sb.AppendFormat("A: {0}, address={1}", MyBase.ToString, addressText)
            Return sb.ToString()
        End Function
        Public Property Address() As UInt32
            Get
                Return m_address
            End Get
            Set(ByVal value As UInt32)
                m_address = value
            End Set
        End Property
    End Class

End Namespace

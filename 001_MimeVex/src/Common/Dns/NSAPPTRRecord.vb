' Extends the common resource record with one DnsString owner value. Parsing reads the shared
' fields through the base constructor, then reads the owner from the same ByRef index and count.
' Serializing writes the base bytes followed by the owner bytes, and printing shows the base text
' with the owner appended.
Imports System
Imports System.IO
Imports System.Text
Namespace Common.Dns
Friend Class NSAPPTRRecord
    Inherits ResourceRecord

#Region "Fields"

    Dim pOwner As DnsString

#End Region

#Region "Public Methods"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal bytes() As Byte, ByRef index As Int32, ByRef count As Int32)
        MyBase.New(bytes, index, count)
        ' The owner is read from where the base constructor's reading of the shared fields leaves
        ' index and count.
        pOwner = New DnsString(bytes, index, count)
    End Sub

#End Region

#Region "Overloaded Public Methods"

    Public Overrides Function ToByteArray() As Byte()

        Dim headerBytes() As Byte = MyBase.ToByteArray
        Dim ownerBytes() As Byte = pOwner.ToByteArray
        ' Exact-size buffer: header length plus owner length, written in that order.
        Dim bytes((headerBytes.Length + ownerBytes.Length) - 1) As Byte

        Using writer As New BinaryWriter(New MemoryStream(bytes))
            writer.Write(headerBytes)
            writer.Write(ownerBytes)
        End Using

        Return bytes

    End Function

    Public Overrides Function ToString() As String

        Dim builder As New StringBuilder

        builder.AppendFormat("NSAP: {0}, owner={1}", MyBase.ToString, pOwner.ToString)

        Return builder.ToString

    End Function

#End Region

#Region "Properties"

    Public Property Owner As DnsString
        Get
            Return pOwner
        End Get
        Set(ByVal value As DnsString)
            pOwner = value
        End Set
    End Property

#End Region

End Class
End Namespace

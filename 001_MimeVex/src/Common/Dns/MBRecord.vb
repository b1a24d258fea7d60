' Adds a single mailbox DNS name to the common resource record. The parsing constructor lets the
' base read the shared record fields, then reads the name using the same ByRef index and count.
' ToByteArray writes the base bytes followed by the name bytes, and ToString appends the name to
' the base text.
Imports System
Imports System.IO
Imports System.Text
Namespace Common.Dns
Public Class MBRecord
    Inherits ResourceRecord

#Region "Member Variables"

    Dim pMailboxName As DnsName

#End Region

#Region "Public Methods"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal bytes() As Byte, ByRef index As Int32, ByRef count As Int32)

        MyBase.New(bytes, index, count)

        ' The name is read with the same index and count the base constructor was given, right
        ' after the base has run.
        pMailboxName = New DnsName(bytes, index, count)

    End Sub

#End Region

#Region "Overloaded Methods"

    Public Overrides Function ToByteArray() As Byte()

        Dim headerBytes() As Byte = MyBase.ToByteArray
        Dim MailboxNameBytes() As Byte = pMailboxName.ToByteArray
        ' The output array is sized to the two parts exactly, so the writer fills it with no spare
        ' bytes.
        Dim bytes((headerBytes.Length + MailboxNameBytes.Length) - 1) As Byte

        Using writer As New BinaryWriter(New MemoryStream(bytes))
            writer.Write(headerBytes)
            writer.Write(MailboxNameBytes)
        End Using

        Return bytes

    End Function

    Public Overrides Function ToString() As String

        Dim builder As New StringBuilder

        builder.AppendFormat("MB: {0}, madname={1}", MyBase.ToString, pMailboxName.ToString)

        Return builder.ToString

    End Function

#End Region

#Region "Properties"

    Public Property MailboxName() As DnsName
        Get
            Return pMailboxName
        End Get
        Set(ByVal value As DnsName)
            pMailboxName = value
        End Set
    End Property

#End Region

End Class
End Namespace

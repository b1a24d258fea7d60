Imports System.IO
Imports System.Text

Namespace Common.Dns
    Public Class MRRecord
        Inherits ResourceRecord
        Private _newMailboxName As DnsName

        ''' <summary>
        ''' NewMailboxName stays Nothing until set, and both ToByteArray and ToString call into it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Reads one DnsName after the base fields, passing the same ByRef index and count.
        ''' </summary>
        Public Sub New(ByVal bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)

            Me._newMailboxName = New DnsName(bytes, index, count)
        End Sub

        Public Overrides Function ToByteArray() As Byte()
            Dim buffer As Byte() = MyBase.ToByteArray()
            Dim nameBuffer As Byte() = Me._newMailboxName.ToByteArray()

            ' Exactly the base length plus the name length. The writer's MemoryStream wraps this
            ' fixed array and cannot grow past it.
            Dim totalBuffer(buffer.Length + nameBuffer.Length - 1) As Byte
            Using writer As New BinaryWriter(New MemoryStream(totalBuffer))
                writer.Write(buffer)
                writer.Write(nameBuffer)
            End Using

            Return totalBuffer
        End Function

        Public Overrides Function ToString() As String
            Dim builder As New StringBuilder
            builder.AppendFormat("MR: {0}, newname={1}", MyBase.ToString(), Me._newMailboxName.ToString())
            Return builder.ToString()
        End Function

        Public Property NewMailboxName() As DnsName
            Get
                Return Me._newMailboxName
            End Get
            Set(ByVal value As DnsName)
                Me._newMailboxName = value
            End Set
        End Property
    End Class
End Namespace

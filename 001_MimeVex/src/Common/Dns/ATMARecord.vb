Imports System.IO
Imports System.Text

Namespace Common.Dns
    ''' <summary>
    ''' Adds no fields of its own. Parsing and serialization pass through to ResourceRecord, and
    ''' only ToString adds the "ATMA: " tag.
    ''' </summary>
    Friend Class ATMARecord
        Inherits ResourceRecord

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)

            ' The reader is opened and closed without reading anything, so this constructor leaves
            ' index and count as the base constructor set them.
            Using reader As New BinaryReader(New MemoryStream(bytes, index, count))
            End Using
        End Sub

        Public Overrides Function ToByteArray() As Byte()
            Dim buffer As Byte() = MyBase.ToByteArray()
            ' Copies the base bytes into a buffer of the same length.
            Dim totalBuffer(buffer.Length - 1) As Byte

            Using writer As New BinaryWriter(New MemoryStream(totalBuffer))
                writer.Write(buffer)
            End Using

            Return totalBuffer
        End Function

        Public Overrides Function ToString() As String
            Dim builder As New StringBuilder
            builder.AppendFormat("ATMA: {0}", MyBase.ToString())
            Return builder.ToString()
        End Function
    End Class
End Namespace

' Represents a KEY resource record that carries nothing beyond the common resource-record header.
' Parsing is left to the base constructor, and serialization writes only the header bytes.
Imports System.IO
Imports System.Text

Namespace Common.Dns
    Friend Class KEYRecord
        Inherits ResourceRecord
        Public Sub New()
        End Sub

        Public Sub New(bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)
            ' A reader is opened over the remaining bytes and disposed at once without reading
            ' anything, so index and count move only as far as the base constructor moves them.
            Dim br As New BinaryReader(New MemoryStream(bytes, index, count))
            If br IsNot Nothing Then
                DirectCast(br, IDisposable).Dispose()
            End If
        End Sub

        Public Overrides Function ToByteArray() As Byte()
            Dim headerBytes As Byte() = MyBase.ToByteArray()
            ' The buffer is exactly the header's length, so the output is just a copy of the
            ' header bytes.
            Dim bytes As Byte() = New Byte(headerBytes.Length - 1) {}
            Using bw As New BinaryWriter(New MemoryStream(bytes))
                bw.Write(headerBytes)
            End Using

            Return bytes
        End Function

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder()
            sb.AppendFormat("KEY: {0}", MyBase.ToString())
            Return sb.ToString()
        End Function
    End Class
End Namespace

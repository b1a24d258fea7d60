Imports System.IO
Imports System.Text

Namespace Common.Dns
    Public Class NULLRecord
        Inherits ResourceRecord
        Private _data As Byte()


        Public Sub New()
        End Sub

        Public Sub New(bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)

            Using br As New BinaryReader(New MemoryStream(bytes, index, count))
                ' Reads DataLength bytes starting at index; ReadBytes returns fewer if the buffer
                ' ends early. This constructor then moves index and count past the bytes read.
                _data = br.ReadBytes(CInt(DataLength))
            End Using
            index += _data.Length
            count -= _data.Length
        End Sub

        Public Overrides Function ToByteArray() As Byte()
            Dim headerBytes As Byte() = MyBase.ToByteArray()
            ' The data is copied raw after the header. This throws if Data is Nothing, as after
            ' the parameterless constructor.
            Dim bytes As Byte() = New Byte(headerBytes.Length + _data.Length - 1) {}
            Using bw As New BinaryWriter(New MemoryStream(bytes))
                bw.Write(headerBytes)
                bw.Write(_data)
            End Using

            Return bytes
        End Function

        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder()
            ' The data is shown as hexadecimal bytes.
            sb.AppendFormat("NULL: {0}, data={1}", MyBase.ToString(), BitConverter.ToString(_data))
            Return sb.ToString()
        End Function

#Region " Public Properties "


        Public Property Data() As Byte()
            Get
                Return _data
            End Get
            Set(value As Byte())
                _data = value
            End Set
        End Property

#End Region
    End Class
End Namespace

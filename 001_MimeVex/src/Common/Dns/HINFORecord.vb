Imports System.IO
Imports System.Text

Namespace Common.Dns
    Public Class HINFORecord
        Inherits ResourceRecord

        Private _cpuType As DnsString
        Private _osType As DnsString

        ''' <summary>
        ''' After this constructor, CpuType and OsType are Nothing. Both must be set before
        ''' ToByteArray or ToString, which call into them.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Reads the CPU string, then the OS string, after the base fields, passing index and count
        ''' ByRef to each. ToByteArray writes them in the same order, so parsing and serializing
        ''' mirror each other.
        ''' </summary>
        Public Sub New(ByVal bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)

            Me._cpuType = New DnsString(bytes, index, count)
            Me._osType = New DnsString(bytes, index, count)
        End Sub

        Public Overrides Function ToByteArray() As Byte()
            Dim buffer As Byte() = MyBase.ToByteArray()
            Dim cpuTypeBuffer As Byte() = Me._cpuType.ToByteArray()
            Dim osTypeBuffer As Byte() = Me._osType.ToByteArray()

            ' Sized to the exact sum of the three parts, for example 12 + 4 + 6 = 22 bytes. A
            ' MemoryStream over a fixed array cannot grow, so the parts must fill it exactly.
            Dim totalBuffer(buffer.Length + cpuTypeBuffer.Length + osTypeBuffer.Length - 1) As Byte
            Using writer As New BinaryWriter(New MemoryStream(totalBuffer))
                writer.Write(buffer)
                writer.Write(cpuTypeBuffer)
                writer.Write(osTypeBuffer)
            End Using

            Return totalBuffer
        End Function

        Public Overrides Function ToString() As String
            Dim builder As New StringBuilder
            builder.AppendFormat("HINFO: {0}, cpu={1}, os={2}", MyBase.ToString(), Me._cpuType.ToString(), Me._osType.ToString())
            Return builder.ToString()
        End Function

        Public Property CpuType() As DnsString
            Get
                Return Me._cpuType
            End Get
            Set(ByVal value As DnsString)
                Me._cpuType = value
            End Set
        End Property

        Public Property OsType() As DnsString
            Get
                Return Me._osType
            End Get
            Set(ByVal value As DnsString)
                Me._osType = value
            End Set
        End Property
    End Class
End Namespace

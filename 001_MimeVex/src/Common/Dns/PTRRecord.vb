Imports System.IO
Imports System.Text

Namespace Common.Dns
    ''' <summary>
    ''' A PTR record's data is the domain name the owner points to.
    ''' </summary>
    Public Class PTRRecord
        Inherits ResourceRecord

        Private m_pointerName As DnsName

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal bytes() As Byte, ByRef index As Integer, ByRef count As Integer)
            MyBase.New(bytes, index, count)
            ' The base constructor left index on the RDATA, which holds only this name. The name
            ' may use pointers into the message, so the whole byte array is passed.
            m_pointerName = New DnsName(bytes, index, count)
        End Sub

        ''' <summary>
        ''' The base part writes DataLength as stored, not recomputed, so it must equal
        ''' nameBytes.Length for the output to parse. The name itself is written uncompressed.
        ''' </summary>
        Public Overrides Function ToByteArray() As Byte()
            Dim headerBytes() As Byte = MyBase.ToByteArray()
            Dim nameBytes() As Byte = m_pointerName.ToByteArray()
            Dim messageBytes(headerBytes.Length + nameBytes.Length - 1) As Byte
            Using writer As BinaryWriter = New BinaryWriter(New MemoryStream(messageBytes))
                writer.Write(headerBytes)
                writer.Write(nameBytes)
            End Using
            Return messageBytes
        End Function

        Public Overrides Function ToString() As String
            Dim builder As New StringBuilder
            builder.AppendFormat("PTR: {0}, ptrdname={1}", MyBase.ToString(), m_pointerName.ToString())
            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Nothing after the parameterless constructor, so it must be set before ToByteArray or
        ''' ToString is called.
        ''' </summary>
        Public Property PointerName() As DnsName
            Get
                Return m_pointerName
            End Get
            Set(ByVal Value As DnsName)
                m_pointerName = Value
            End Set
        End Property
    End Class
End Namespace

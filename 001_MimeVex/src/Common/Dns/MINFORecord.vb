Imports System.IO
Imports System.Text

Namespace Common.Dns

    ''' <summary>
    ''' Summary of MINFORecord
    ''' </summary>
    ''' <remarks/>
    Public Class MINFORecord
        Inherits ResourceRecord

        Private Const PreferenceLength As Integer = 2

        ''' <summary>
        ''' Create an empty <see cref="MINFORecord"/>
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Parse a <see cref="MINFORecord"/>
        ''' </summary>
        ''' <param name="bytes">byte array to parse the record from</param>
        ''' <param name="index">current index into the array</param>
        ''' <param name="count">total bytes remaining</param>
        Public Sub New(ByVal bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
            ' The base constructor runs first and moves index and count past what it reads, so the
            ' two names are parsed from where it stops.
            MyBase.New(bytes, index, count)

            ' get the values
            m_responsibleMailboxName = New DnsName(bytes, index, count)
            ' The responsible name is read before the error name because each DnsName advances
            ' index and count; swapping these lines would swap the two values.
            m_errorMailboxName = New DnsName(bytes, index, count)
        End Sub

        ''' <summary>
        ''' Create a byte array version of the <see cref="MINFORecord"/> that is suitable for sending to a DNS server
        ''' </summary>
        ''' <returns>The byte array representation of the <see cref="MINFORecord"/></returns>
        Public Overrides Function ToByteArray() As Byte()
            ' Both names must be set first. A record built with the empty constructor leaves them
            ' Nothing, and these calls then throw NullReferenceException.
            Dim minfoBytes As Byte() = MyBase.ToByteArray()
            Dim responsibleBytes As Byte() = m_responsibleMailboxName.ToByteArray()
            Dim errorBytes As Byte() = m_errorMailboxName.ToByteArray()

            ' The array is sized to exactly the three parts. For example, 10 + 5 + 7 bytes gives a
            ' 22-byte array, which the writer fills with nothing left over.
            Dim rdata(minfoBytes.Length + responsibleBytes.Length + errorBytes.Length - 1) As Byte

            Using writer As New BinaryWriter(New MemoryStream(rdata))
                ' The write order matches the parsing constructor: the base bytes, then the
                ' responsible name, then the error name.
                writer.Write(minfoBytes)
                writer.Write(responsibleBytes)
                writer.Write(errorBytes)
            End Using

            Return rdata
        End Function

        ''' <summary>
        ''' Creates a string version of the <see cref="MINFORecord"/>
        ''' </summary>
        ''' <returns>A string version of the <see cref="MINFORecord"/></returns>
        Public Overrides Function ToString() As String
            Dim builder As New StringBuilder

            builder.AppendFormat("MINFO: {0}, rmailbx={1}, emailbx={2}", MyBase.ToString(), m_responsibleMailboxName.ToString(), m_errorMailboxName.ToString())

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Get or set the <see cref="DnsName"/> of the error mailbox
        ''' </summary>
        Public Property ErrorMailboxName() As DnsName
            Get
                Return m_errorMailboxName
            End Get
            Set(ByVal value As DnsName)
                m_errorMailboxName = value
            End Set
        End Property
        Private m_errorMailboxName As DnsName

        ''' <summary>
        ''' Get or set the <see cref="DnsName"/> of the responsible mailbox
        ''' </summary>
        Public Property ResponsibleMailboxName() As DnsName
            Get
                Return m_responsibleMailboxName
            End Get
            Set(ByVal value As DnsName)
                m_responsibleMailboxName = value
            End Set
        End Property
        Private m_responsibleMailboxName As DnsName

    End Class


End Namespace

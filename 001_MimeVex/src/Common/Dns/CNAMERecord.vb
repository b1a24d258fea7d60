Imports System.IO
Imports System.Text

Namespace Common.Dns

    ''' <summary>
    ''' The <i>CNAMERecord</i> type represents an RFC defined canonical name resource record.
    ''' </summary>
    Public Class CNAMERecord
        Inherits ResourceRecord

        ''' <summary>
        ''' The canonical name.
        ''' </summary>
        Private canonicalNameValue As DnsName


        ''' <summary>
        ''' Initializes a new instance of the <see cref="CNAMERecord"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub


        ''' <summary>
        ''' Initializes a new instance of the <see cref="CNAMERecord"/> class.
        ''' </summary>
        ''' <param name="bytes">The bytes to create the <see cref="CNAMERecord"/> from.</param>
        ''' <param name="index">The initial index into the byte array.</param>
        ''' <param name="count">The number of bytes read from the byte array.</param>
        Public Sub New(ByVal bytes As Byte(), ByRef index As Integer, ByRef count As Integer)
            ' The index and count are passed by reference, so the name is read from where the base
            ' record parsing stopped.
            MyBase.New(bytes, index, count)
            ' Canonical name
            canonicalNameValue = New DnsName(bytes, index, count)
        End Sub


        ''' <inheritdoc />
        Public Overrides Function ToByteArray() As Byte()
            ' Render superclass part
            Dim superRecord As Byte() = MyBase.ToByteArray()

            ' Render rest
            Dim canonicalNameRecord As Byte() = canonicalNameValue.ToByteArray()

            ' Merge
            Dim record As Byte() = New Byte(superRecord.Length + canonicalNameRecord.Length - 1) {}
            ' The buffer is sized exactly to both parts. For example, a 20-byte base part and a
            ' 12-byte name give a 32-byte record.
            Using writer As BinaryWriter = New BinaryWriter(New MemoryStream(record))
                ' The base part is written before the name, in the same order the constructor
                ' reads them.
                writer.Write(superRecord)
                writer.Write(canonicalNameRecord)
            End Using

            Return record
        End Function


        ''' <inheritdoc />
        Public Overrides Function ToString() As String
            Dim sb As StringBuilder = New StringBuilder()
            sb.AppendFormat("CNAME: {0}, cname={1}", MyBase.ToString(), canonicalNameValue.ToString())
            Return sb.ToString()
        End Function


#Region "Properties"


        ''' <summary>
        ''' Canonical name.
        ''' </summary>
        ''' <value>The canonical name of the CNAME.</value>
        Public Property CanonicalName() As DnsName
            Get
                Return canonicalNameValue
            End Get
            Set(ByVal value As DnsName)
                canonicalNameValue = value
            End Set
        End Property


#End Region
    End Class
End Namespace

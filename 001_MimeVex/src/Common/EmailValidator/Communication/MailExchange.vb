Imports System.Text
Imports Dns = MimeVex.Common.EmailValidator.Dns

Namespace Common.EmailValidator.Communication
    Friend Class MailExchange
        Inherits Dns.Resource

        ''' <summary>
        ''' Both fields keep their defaults, Nothing and 0, until unpack fills them.
        ''' </summary>
        Private exchange As String
        Private preference As Integer

        Public Sub New(name As String, type As Integer, cls As Integer, timeToLive As Integer)
            MyBase.New(name, type, cls, timeToLive)
        End Sub


        Public Function GetExchange() As String
            Return exchange
        End Function

        Public Function GetPreference() As Integer
            Return preference
        End Function

        Public Overrides Function ToString() As String
            ' With preference 10 the text begins "Preference=10,Mail exchanger=" followed by the
            ' host name and the base text.
            Return "Preference=" & preference & ",Mail exchanger=" & exchange & "," & MyBase.ToString()
        End Function

        ''' <summary>
        ''' Reads the record data from Position and returns the offset just past the exchange name,
        ''' where the caller resumes reading.
        ''' </summary>
        Friend Overrides Function unpack(data As Byte(), Position As Integer, len As Integer, message As Dns.Message) As Integer
            ' Preference is a big-endian 16-bit value, so bytes 0x00 0x0A give 10. The exchange
            ' host name follows straight after it.
            preference = (CInt(data(Position)) << 8) Or (data(Position + 1) And &HFF)
            ' Skips the two preference bytes to reach the name.
            Position += 2
            Dim sb As New StringBuilder()
            ' The name is appended to sb, and the returned position replaces Position.
            Position = message.uncompress(Position, sb)
            exchange = sb.ToString()
            Return Position
        End Function
    End Class
End Namespace

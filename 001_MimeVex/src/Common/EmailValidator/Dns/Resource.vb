Imports System.Text

Namespace Common.EmailValidator.Dns
    Friend Class Resource
        Inherits Question

        Private details As String
        Public ResourceType As Integer
        Protected timeToLive As Integer

        ''' <summary> Creates a Resource record </summary>
        ''' <param name="name"> The domain name of the record </param>
        ''' <param name="type"> The type of the resource record </param>
        ''' <param name="cls"> The class of the resource record </param>
        Public Sub New(name As String, type As Integer, cls As Integer, timeToLive As Integer)
            MyBase.New(name, type, cls)
            Me.timeToLive = timeToLive
            details = Nothing
        End Sub

        ''' <summary>
        ''' Compares name, type, class and TTL but not details, so records with different data can
        ''' compare equal. This overloads rather than overrides Object.Equals, and a Nothing
        ''' argument throws.
        ''' </summary>
        Public Overloads Function Equals(r As Resource) As Boolean
            If Not String.Equals(name, r.name) OrElse type <> r.type OrElse cls <> r.cls OrElse timeToLive <> r.timeToLive Then Return False
            Return True
        End Function

        ''' <returns> The remaining life of the record, in seconds </returns>
        Public Function GetTimeToLive() As Long
            Return timeToLive
        End Function

        ''' <summary>
        ''' Writes the TTL followed by a zero data length, so no record data goes out.
        ''' </summary>
        Friend Overridable Sub pack(message As Message)
            message.packInt(timeToLive)
            message.packShort(0) ' empty data length
        End Sub

        Public Overrides Function ToString() As String
            ' Zero parts are skipped. Example: TTL 90061 gives "1 day(s) 1 hour(s) 1 minutes(s) 1
            ' second(s)". TTL 0 gives "()". The trailing space is trimmed before the closing
            ' bracket.
            Dim ttl As New TimeSpan(0, 0, 0, timeToLive, 0)
            Dim s As String = MyBase.ToString() & ",TTL=" & timeToLive
            s &= " ("
            If ttl.Days > 0 Then s &= ttl.Days & " day(s) "
            If ttl.Hours > 0 Then s &= ttl.Hours & " hour(s) "
            If ttl.Minutes > 0 Then s &= ttl.Minutes & " minutes(s) "
            If ttl.Seconds > 0 Then s &= ttl.Seconds & " second(s) "
            s = s.Trim()
            s &= ") "

            If details IsNot Nothing Then
                s &= ",[" & details & "]"
            End If

            Return s
        End Function

        ''' <summary> Converts Rdata to a String </summary>
        Friend Overridable Function unpack(data As Byte(), pos As Integer, length As Integer, message As Message) As Integer
            Dim sb As New StringBuilder()
            ' Default implementation
            pos = message.uncompress(pos, sb)
            details = sb.ToString()
            Return pos
        End Function

    End Class
End Namespace

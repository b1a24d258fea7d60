Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Text

Namespace Web.UI.Ftp.Commands
''' <summary>
''' Represents the FTP port command and is used to control data transfers.
''' </summary>
Public Class PortCommand
    Inherits FtpCommand

    ''' <summary>
    ''' Initializes a new instance of the PortCommand class.
    ''' </summary>
    Public Sub New()
        ' FTP PORT command telling the server where to open the data connection.
        MyBase.New("PORT")
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the PortCommand class based on the given
    ''' command string.
    ''' </summary>
    ''' <param name="command"></param>
    Public Sub New(ByVal command As String)
        MyBase.New("PORT")
        ' The parsed parameter text is turned into an IPEndPoint.
        Me.myHostPort = ParseHostPort(ParseParameters(command))
    End Sub

    ''' <summary>
    ''' Converts the given PortCommand object into the string form 
    ''' required by a valid FTP port command.
    ''' </summary>
    ''' <returns>
    ''' A string that is suitable for passing to an FTP server.
    ''' </returns>
    Public Overrides Function ToString() As String
        ' HostPort must be set before calling ToString, or the address lookup throws
        ' NullReferenceException.
        Dim builder As StringBuilder = New StringBuilder
        builder.Append(MyBase.ToString)
        builder.Append(" ")
        Dim hostID As String = _
          Me.myHostPort.Address.ToString
        Dim dotMatcher As Regex = _
          New Regex("\.")
        builder.Append(dotMatcher.Replace(hostID, ","))
        builder.Append(",")
        ' The port is sent as high byte then low byte: 5001 gives 19,137 (19*256 + 137).
        builder.AppendFormat("{0},{1}", _
          (Me.myHostPort.Port >> 8 And _
            Byte.MaxValue), _
          (Me.myHostPort.Port And _
            Byte.MaxValue))
        builder.Append(MyBase.lineTerminator)

        Return builder.ToString
    End Function

    ' The IP end point (IP address and port number) where a 
    ' server should establish a separate data connection to the
    ' client.
    Private myHostPort As IPEndPoint

    ''' <summary>
    ''' Specifies the IP end point (IP address and port number) where a 
    ''' server should establish a separate data connection to the client.
    ''' </summary>
    Public Property HostPort() As IPEndPoint
        Get
            Return myHostPort
        End Get
        Set(ByVal value As IPEndPoint)
            myHostPort = value
        End Set
    End Property
End Class
End Namespace 'PortCommand

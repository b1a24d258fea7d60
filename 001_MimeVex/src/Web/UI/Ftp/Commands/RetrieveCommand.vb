Namespace Web.UI.Ftp.Commands
''' <summary>
''' Represents the FTP retrieve (RETR) command type.
''' </summary>
Public Class RetrieveCommand
    Inherits FtpCommand

    ''' <summary>
    ''' Initializes a new instance of the RetrieveCommand class.
    ''' </summary>
    Public Sub New()
        ' FTP RETR command naming a file to download.
        MyBase.New("RETR")
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the RetrieveCommand class 
    ''' based on the given command string.
    ''' </summary>
    ''' <param name="command">
    ''' A string representing a complete FTP retrieve command.
    ''' </param>
    Public Sub New(ByVal command As String)
        MyBase.New("RETR")
        ' Only the parameter text parsed from the full command line is kept, as the path.
        Me.myPathName = ParseParameters(command)
    End Sub

    ''' <summary>
    ''' Converts the given RetrieveCommand object into the string 
    ''' form required by a valid FTP retrieve command.
    ''' </summary>
    ''' <returns>
    ''' A string that is suitable for passing to an FTP server.
    ''' </returns>
    Public Overrides Function ToString() As String
        ' Base text, one space, the path, then the line terminator. A Nothing path concatenates as
        ' empty text.
        Return MyBase.ToString & " " & Me.myPathName & MyBase.lineTerminator
    End Function

    ' The path name of the file to be retrieved.
    Private myPathName As String

    ''' <summary>
    ''' Specifies the path name of the file to be retrieved.
    ''' </summary>
    Public Property PathName() As String
        Get
            Return myPathName
        End Get
        Set(ByVal value As String)
            myPathName = value
        End Set
    End Property

End Class
End Namespace 'RetrieveCommand

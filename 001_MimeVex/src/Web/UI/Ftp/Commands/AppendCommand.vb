Imports MimeVex.Web.UI.Ftp

Namespace Web.UI.Ftp.Commands
''' <summary>
''' Represents an FTP APPE command.
''' </summary>
Public Class AppendCommand
    Inherits FtpCommand

    Private m_pathName As String

    ''' <summary>
    ''' Initializes a new instance of the AppendCommand class.
    ''' </summary>
    Public Sub New()
        MyBase.New("APPE")
    End Sub ' New

    ''' <summary>
    ''' Initializes a new instance of the AppendCommand class.
    ''' with the specified command string.
    ''' </summary>
    ''' <param name="command">The command.</param>
    Public Sub New(ByVal command As String)
        MyBase.New("APPE")
        ' Everything ParseParameters returns becomes the path, without validation.
        m_pathName = FtpCommand.ParseParameters(command)
    End Sub ' New

    ''' <summary>
    ''' Returns the string representation of the FTP command.
    ''' </summary>
    Public Overrides Function ToString() As String
		' PathName "/logs/a.txt" yields the command name, a space and "/logs/a.txt". A Nothing
		' path still leaves the trailing space.
		Return MyBase.ToString() & " " & m_pathName & lineTerminator
	End Function

    ''' <summary>
    ''' Gets or sets the pathName of the file to be appended 
    ''' to at the server.
    ''' </summary>
    Public Property PathName() As String
		Get
			Return m_pathName
		End Get
		Set(ByVal value As String)
			m_pathName = value
		End Set
	End Property

	
End Class  ' AppendCommand
End Namespace

' Represents the CWD command, with a path taken from a parsed command line or assigned directly.
Namespace Web.UI.Ftp.Commands

Public Class ChangeWorkingDirectoryCommand
  Inherits FtpCommand

  Public Sub New()
    MyBase.New("CWD")
  End Sub

  Public Sub New(ByVal command As String)
    MyBase.New("CWD")
    
    Me._pathName = FtpCommand.ParseParameters(command)
  End Sub
  
  Public Overrides Function ToString() As String
    ' Always appends the space and path, even when the path is Nothing or empty, unlike the
    ' optional handling in ListCommand.
    Return MyBase.ToString & " " & Me._pathName & lineTerminator
  End Function

  Private _pathName As String
  Public Property PathName() As String
    Get
      Return Me._pathName
    End Get
    Set(ByVal value As String)
      Me._pathName = value
    End Set
  End Property

End Class

End Namespace

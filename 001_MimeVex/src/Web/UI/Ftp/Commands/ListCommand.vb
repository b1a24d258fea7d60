' Represents the LIST command, whose path argument is optional both when it is parsed through
' ParseOptionalParameters and when it is written back out.
Imports System.Text

Namespace Web.UI.Ftp.Commands

Public Class ListCommand
  Inherits FtpCommand

  Public Sub New()
    MyBase.New("LIST")
  End Sub

  Public Sub New(ByVal command As String)
    MyBase.New("LIST")
    
    Me._pathName = FtpCommand.ParseOptionalParameters(command)
  End Sub
  
  Public Overrides Function ToString() As String
    Dim s As New StringBuilder
    
    s.Append(MyBase.ToString)
    
    ' A Nothing or empty path produces only the base text and the terminator, with no trailing
    ' space.
    If Not Me._pathName Is Nothing AndAlso Me._pathName.Length > 0 Then
      s.Append(" ")
      s.Append(Me._pathName)
    End If  
    
    s.Append(lineTerminator)

    Return s.ToString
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

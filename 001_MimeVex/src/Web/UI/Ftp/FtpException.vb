' Exception for FTP failures. Its constructors are Friend, so only this assembly creates it,
' optionally attaching a command reply or wrapping an inner exception.
Imports System

Namespace Web.UI.Ftp

<Serializable()> _
Public Class FtpException
  Inherits ApplicationException
  
  Friend Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
  
  Friend Sub New(ByVal message As String, ByVal ftpCommandReply As Commands.FtpCommandReply)
    MyBase.New(message)
    Me._ftpCommandReply = ftpCommandReply
  End Sub
  
  Friend Sub New(ByVal message As String, ByVal innerException As Exception)
    MyBase.New(message, innerException)
  End Sub
  
  
  ''' <summary>
  ''' Set only by the reply overload; it stays Nothing for the other constructors.
  ''' </summary>
  Private _ftpCommandReply As Commands.FtpCommandReply
  Public ReadOnly Property FtpCommandReply() As Commands.FtpCommandReply
    Get
      Return _ftpCommandReply
    End Get
  End Property
End Class

End Namespace

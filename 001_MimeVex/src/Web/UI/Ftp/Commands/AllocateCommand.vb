' Represents the ALLO command, which carries a byte count that is either set directly or parsed
' from a received command line. ToString rebuilds the wire text from that count.
Imports System.Text

Namespace Web.UI.Ftp.Commands

Public Class AllocateCommand
  Inherits FtpCommand

  Public Sub New()
    MyBase.New("ALLO")
  End Sub

  Public Sub New(ByVal command As String)
    MyBase.New("ALLO")
    
    Dim bytesToReserve As String = FtpCommand.ParseParameters(command)
      
    ' Any parse failure, such as a missing number or one outside the Long range, is traced and
    ' rethrown as FtpException with the original as its inner exception.
    Try
      Me._bytesToReserve = Long.Parse(bytesToReserve)
    Catch ex As Exception
      Dim message As String = "The allocate command syntax is invalid - " & command
      
      Ftp.Trace(message)
      
      Throw New FtpException(message, ex)
    End Try
  End Sub

  ''' <summary>
  ''' Writes the base text, a space, the count and lineTerminator, so a count of 1024 ends the line
  ''' with ' 1024'.
  ''' </summary>
  Public Overrides Function ToString() As String
    Dim s As New StringBuilder
    
    s.Append(MyBase.ToString)
    s.Append(" ")
    s.Append(Me._bytesToReserve.ToString)
    s.Append(lineTerminator)
    
    Return s.ToString
  End Function

  Private _bytesToReserve As Long
  Public Property BytesToReserve() As Long
    Get
      Return Me._bytesToReserve
    End Get
    Set(ByVal value As Long)
      Me._bytesToReserve = value
    End Set
  End Property

End Class

End Namespace

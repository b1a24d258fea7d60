Namespace Web.UI.Ftp.Proxy.Socks4

  ''' <summary>
  ''' Represents a SOCKS4 connect command sent by a Socks4Client to a SOCKS4 proxy server.
  ''' </summary>
  Friend Class Socks4ConnectCommand
    Inherits Socks4Command

    ''' <summary>
    ''' Fixes the command code to Connect; nothing else differs from Socks4Command.
    ''' </summary>
    Public Sub New()
      MyBase.New(CommandCode.Connect)
    End Sub

  End Class

End Namespace

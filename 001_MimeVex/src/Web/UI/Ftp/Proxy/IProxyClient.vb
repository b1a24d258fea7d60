' Internal proxy client contract: Connect takes a server address, port and credentials and returns
' a TcpClient; send and receive timeouts are settable.
Imports System.Net.Sockets

Namespace Web.UI.Ftp.Proxy
	Friend Interface IProxyClient
		Function Connect(ByVal serverAddress As String, ByVal serverPort As Integer, ByVal userName As String, ByVal password As String) As TcpClient
        Property ReceiveTimeout() As Integer
        Property SendTimeout() As Integer
	End Interface
End Namespace

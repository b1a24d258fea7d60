' SOCKS5 command byte; only Connect, value 1, is defined.
Namespace Web.UI.Ftp.Proxy.Socks5
	Friend Enum CommandCode
		Connect = &H1
	End Enum
End Namespace

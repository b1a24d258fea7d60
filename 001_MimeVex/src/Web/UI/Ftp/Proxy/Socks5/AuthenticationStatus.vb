' SOCKS5 credential check status byte: 0 succeeds, 1 fails.
Namespace Web.UI.Ftp.Proxy.Socks5
	Friend Enum AuthenticationStatus
		Successful = &H0
		Failed = &H1
	End Enum
End Namespace

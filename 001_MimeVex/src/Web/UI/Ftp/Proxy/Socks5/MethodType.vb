' SOCKS5 authentication method bytes; 0xFF means no offered method was accepted.
Namespace Web.UI.Ftp.Proxy.Socks5
	Friend Enum MethodType
		NoAuthenticationRequired = &H0
		GSSAPI = &H1
		UsernamePassword = &H2
		NoAcceptableMethods = &HFF
	End Enum
End Namespace

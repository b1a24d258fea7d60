' SOCKS5 address type bytes: IPv4 is 1, DomainName 3, IPv6 4.
Namespace Web.UI.Ftp.Proxy.Socks5
	Friend Enum AddressType
		IPv4 = &H1
		DomainName = &H3
		IPv6 = &H4
	End Enum
End Namespace

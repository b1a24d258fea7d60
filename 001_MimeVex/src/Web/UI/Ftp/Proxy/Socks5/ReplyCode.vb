' SOCKS5 reply codes; Succeeded is 0 and the rest count up to 8.
Namespace Web.UI.Ftp.Proxy.Socks5
	Friend Enum ReplyCode
		Succeeded = 0
		ServerFailure
		ConnectionNotAllowed
		NetworkUnreachable
		HostUnreachable
		ConnectionRefused
		TTLExpired
		CommandNotSupported
		AddressTypeNotSupported
	End Enum
End Namespace

' Proxy kinds; None is value 0, the unassigned default.
Namespace Web.UI.Ftp.Proxy
	Public Enum ProxyType

        None

		Http

		Socks4
		Socks4A
		Socks5
    End Enum
End Namespace

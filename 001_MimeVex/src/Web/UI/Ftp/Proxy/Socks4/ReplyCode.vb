' SOCKS4 reply codes 0x5A to 0x5D; only 0x5A grants the request.
Namespace Web.UI.Ftp.Proxy.Socks4
	Friend Enum ReplyCode
		RequestGranted = &H5A
		RequestRejected = &H5B
		RequestRejectedConnectError = &H5C
		RequestRejectedDifferentUserNames = &H5D
	End Enum
End Namespace

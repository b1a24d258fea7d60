Namespace Web.UI.Ftp
	''' <remarks>
	''' Specifies how files should be transferred between client and server.
	''' </remarks>
	Public Enum TransferMode
		''' <remarks>
		''' ASCII transfer mode. Converts every line that contains a carriage return and/or 
		''' line feed, to be the end of line character for that Operating System type (for
		''' example in Windows carriage return and line feed or CR+LF is used as the end of
		''' line character).
		''' </remarks>
		Ascii

		''' <remarks>
		''' Binary (image) transfer mode. Binary transfers perform no translations 
		''' and the data is sent literally. You should select this mode if you are 
		''' transferring binary files.
		''' </remarks>
		Binary
	End Enum
End Namespace

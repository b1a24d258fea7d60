Imports System.IO

Namespace Web.UI.Ftp.Proxy.Socks4


	''' <summary>
	''' Represents a reply from a SOCKS version 4 command request.
	''' </summary>
	Friend Class Socks4CommandReply

		''' <summary>
		''' A reply shorter than two bytes cannot hold both the version and the reply code. Any
		''' bytes past these two are read as the destination port and address.
		''' </summary>
		Private Const minimumReplyLength As Integer = 2
		Private _destinationAddress As String
		Private _destinationPort As Integer
		Private _replyCode As ReplyCode
		Private _versionNumber As Byte

		''' <summary>
		''' Creates a new <see cref="Socks4CommandReply"></see> object with the specified parameters.
		''' </summary>
		''' <param name="bytes">
		''' A <see cref="System.Array" />
		''' of bytes containing the raw command reply data.
		''' </param>
		''' <param name="index">
		''' The zero-based position in <paramref name="bytes" />
		''' at which to begin reading the command reply.
		''' </param>
		''' <param name="count">
		''' The number of bytes to read.
		''' </param>
		''' <exception cref="ProxyException">
		''' The command reply is too short.
		''' </exception>
		Sub New(ByVal bytes() As Byte, ByVal index As Integer, ByVal count As Integer)

			MyBase.New()

			If count < minimumReplyLength Then
				Throw New ProxyException("The command reply is too short.")
			End If

			' The reader only sees bytes from index up to index plus count, so data around that
			' slice is never read.
			Using buffer As New BinaryReader(New MemoryStream(bytes, index, count))

				_versionNumber = buffer.ReadByte()
				_replyCode = CType(buffer.ReadByte(), ReplyCode)

				' Past the first two bytes, a two-byte port comes first and then a four-byte IPv4
				' address, both read big-endian.
				If count > minimumReplyLength Then

					_destinationPort = BigEndian.ReadUshort(buffer)
					' The four address bytes are passed in the order they arrive, which is the
					' order this IPAddress constructor takes.
					Dim dstIP As New System.Net.IPAddress(buffer.ReadBytes(4))
					_destinationAddress = dstIP.ToString()

				Else

					' With a two-byte reply the port is 0 and the address is Nothing, so callers
					' must allow for a missing address.
					_destinationPort = 0
					_destinationAddress = Nothing

				End If

			End Using

		End Sub

		''' <summary>
		''' Gets the destination address contained in the command reply.
		''' </summary>
		''' <value>
		''' A dotted-decimal representation of the IP address.
		''' </value>
		Public ReadOnly Property DestinationAddress() As String
			Get
				Return Me._destinationAddress
			End Get
		End Property

		''' <summary>
		''' Gets the destination port contained in the command reply.
		''' </summary>		
		''' <value>
		''' An integer representing the port.
		''' </value>
		Public ReadOnly Property DestinationPort() As Integer
			Get
				Return Me._destinationPort
			End Get
		End Property

		''' <summary>
		''' Gets the reply code contained in the command response.
		''' </summary>
		''' <value>
		''' One of the<see cref="ReplyCode" /> enumeration values.
		''' </value>
		Public ReadOnly Property ReplyCode() As ReplyCode
			Get
				Return Me._replyCode
			End Get
		End Property

		''' <summary>
		''' Gets the version number contained in the command reply.
		''' </summary>
		''' <value>
		''' The version indicator.
		''' </value>
		Public ReadOnly Property VersionNumber() As Byte
			Get
				Return Me._versionNumber
			End Get
		End Property

	End Class

End Namespace

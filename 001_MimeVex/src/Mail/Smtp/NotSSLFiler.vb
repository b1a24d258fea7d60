Imports System.Data
Imports System
Imports System.IO

Namespace Mail.Smtp
	''' <summary>
	''' SMTP transport that writes outgoing data to a file or a caller's stream instead of a
	''' network. The network members return fixed values. SetFilename or SetStream must run before
	''' any send, because send and Read use stream_ and writer_ without checking for Nothing.
	''' </summary>
	Friend Class NotSSLFiler
		Implements ISMTPTransport
		Public Sub New()
			' Both fields are still Nothing here, so Close does nothing.
			Close()
		End Sub
		Private stream_ As Stream
		Private writer_ As TextWriter
		Public Function ActiveProtocol(i As Integer) As Integer Implements ISMTPTransport.ActiveProtocol
			' Always returns 2, whatever i is.
			Return 2
		End Function
		''' <summary>
		''' Drops both references without closing them. Close, by contrast, closes both streams but
		''' leaves the references set.
		''' </summary>
		Public Overloads Sub clear()
			stream_ = Nothing
			writer_ = Nothing

		End Sub
		Public Overloads Sub Close() Implements ISMTPTransport.Close
			If writer_ IsNot Nothing Then
				' Closing the StreamWriter flushes its buffer and also closes stream_, so the
				' stream Close that follows acts on an already closed stream.
				writer_.Close()
			End If
			If stream_ IsNot Nothing Then
				stream_.Close()
			End If
		End Sub
		Public Overloads Function connect(s As String, i As Integer) As Long Implements ISMTPTransport.connect
			Return 0
		End Function
		Public Overloads Sub Flush() Implements ISMTPTransport.Flush
			If writer_ IsNot Nothing Then
				writer_.Flush()
			End If

		End Sub
		Public Overloads Function GetTimeoutValue() As Integer Implements ISMTPTransport.GetTimeoutValue
			Return 0
		End Function
		Public Overloads Function IsConnected() As Boolean Implements ISMTPTransport.IsConnected
			Return False
		End Function
		Public Overloads Sub quit()
			Me.Close()
		End Sub
		Public Overloads Function Read(bytes() As [Byte], num As Integer) As Integer
			' Ignores how many bytes were actually read and always returns 0.
			stream_.Read(bytes, 0, num)
			Return 0
		End Function
		Public Overloads Function Receive(b() As Byte, i As Integer, s As System.Net.Sockets.SocketFlags) As Integer Implements ISMTPTransport.Receive
			Return 0
		End Function
		Public Overloads Function recv(ByRef str As String, i As Integer) As Integer Implements ISMTPTransport.recv
			str = ""
			Return 0
		End Function
		Public Overloads Function send(bytes() As [Byte], num As Integer) As Long Implements ISMTPTransport.send
			' Flushing first makes text buffered in writer_ reach the stream ahead of these raw
			' bytes.
			Flush()
			stream_.Write(bytes, 0, num)
			Return 0
		End Function
		Public Overloads Function send(str As String, b As Boolean) As Long Implements ISMTPTransport.send
			' Text goes into the writer's buffer and stays there until a later byte send, Flush or
			' Close. The flag b is ignored.
			writer_.Write(str)
			Return 0
		End Function
		Public Overloads Function send(str As String, b As Boolean, encoding As System.Text.Encoding) As Long Implements ISMTPTransport.send
			Dim i As Integer
			Dim p As Byte()
			' The encoded bytes bypass writer_, so the Flush before the write keeps earlier
			' buffered text in order.
			p = encoding.GetBytes(str)
			i = p.Length
			Flush()
			stream_.Write(p, 0, i)
			Return 0
		End Function
		Public Overloads Function SetFilename(filename As String) As Integer
			' FileMode.Create overwrites an existing file. Any previous stream_ is replaced
			' without being closed, and lines end in CRLF.
			stream_ = New FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
			writer_ = New StreamWriter(stream_)
			writer_.NewLine = ControlChars.CrLf
			Return 0
		End Function
		Public Overloads Function SetStream(stream As Stream) As Integer
			stream_ = stream
			' Passing Nothing clears stream_ but leaves the previous writer_ in place.
			If stream_ IsNot Nothing Then
				writer_ = New StreamWriter(stream_)
				writer_.NewLine = ControlChars.CrLf
			End If
			Return 0
		End Function
		''' <summary>
		''' No-op; a file transport has no timeout.
		''' </summary>
		Public Overloads Sub SetTimeoutValue(i As Integer) Implements ISMTPTransport.SetTimeoutValue

		End Sub
		''' <summary>
		''' No-op; this transport does no logging.
		''' </summary>
		Public Overloads Sub SetWriteToLog(o As [Object]) Implements ISMTPTransport.SetWriteToLog
		End Sub
		''' <summary>
		''' No-op.
		''' </summary>
		Public Overloads Sub Shutdown(s As System.Net.Sockets.SocketShutdown) Implements ISMTPTransport.Shutdown
		End Sub
		''' <summary>
		''' Always returns False, as IsConnected does.
		''' </summary>
		Public Overloads Function StartedTLS() As Boolean Implements ISMTPTransport.StartedTLS
			Return False
		End Function
	End Class
End Namespace

' Accepts a stream, a file path or a string and funnels each into Crypto.Adler.CalculateAdler32
' with a stream, offset and count, returning its Integer result. The file overload opens and
' closes its own FileStream, and the string overload first encodes the text as ASCII.
Imports System.IO
Namespace Crypto
Public NotInheritable Class Adler32

	Overloads Public Shared Function Adler(ByVal stream As System.IO.Stream) As Integer
		' Starts at offset 0 and covers the whole stream; CInt throws OverflowException once
		' Length exceeds Integer.MaxValue.
		Return Adler(stream, 0, CInt(stream.Length))
	End Function
	Overloads Public Shared Function Adler(ByVal sourceFile As String) As Integer
		If Not File.Exists(sourceFile) Then Throw New Exception("Filename could not be found")
		Dim fs As New FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.Read)
		Dim value As Integer
		Try
			value = Adler(fs)
		Finally
			fs.Close()
		End Try
		Return value
	End Function
	Overloads  Public Shared Function Adler(ByVal stream As System.IO.Stream, _
										ByVal offset As Integer, _
										ByVal count As Integer) As Integer

		Return Crypto.Adler.CalculateAdler32(stream, offset, count)

	End Function
	Overloads  Public Shared Function AdlerString(ByVal value As String) As Integer
		Dim ms As New MemoryStream(System.Text.Encoding.ASCII.GetBytes(value))

		Return Adler(ms)
	End Function
End Class
End Namespace

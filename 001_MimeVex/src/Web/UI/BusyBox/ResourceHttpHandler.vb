' Serves images and scripts embedded in the executing assembly through an ASP.NET handler.
' ProcessRequest splits the res query value on '$' and picks a branch from the extension of the
' first name. gif and png stream one resource under BusyBox.ImageResourcePath. js concatenates
' every listed script under BusyBox.ScriptResourcePath, may minify it with JavascriptCompressor,
' and sends the text. The noCache, noCompress and noGzip keys each switch off one step, and the
' GzipCompress overloads produce the compressed body. Exceptions are swallowed, so a bad request
' returns only what was written before the failure.
Imports System.IO
Imports System.Web
Imports System.Reflection
Imports System.Text
Imports System.IO.Compression
Imports MimeVex.Web.UI.BusyBox.Utilities
Imports ICSharpCode.SharpZipLib.GZip

Namespace Web.UI.BusyBox
''' <summary>
''' Allows the BusyBoxDotNet.axd?res=... path to be called in order to retrieve embedded script,
''' image or other resources.
''' </summary>
Public NotInheritable Class ResourceHttpHandler
	Implements System.Web.IHttpHandler
	Private Const cacheHoursDuration As Integer = 24
	Friend Const ResourceHandlerPageName As String = "BusyBoxDotNet.axd"

#Region " Utilities "

	''' <summary>
	''' Creates a gzip compressed byte array from string.
	''' </summary>
	''' <param name="input">The string to be gzip compressed</param>
	''' <returns>A gzip compressed byte array</returns>
	Private Shared Function GzipCompress(ByVal input As String) As Byte()
		' ASCII encoding turns each non-ASCII character into '?', so such characters in a script
		' reach the client as '?'.
		Dim byteArray() As Byte = System.Text.Encoding.ASCII.GetBytes(input)
		Dim ms As New MemoryStream
		Dim gz As New GZipOutputStream(ms)
		'Write the string into a GZipStream
		gz.Write(byteArray, 0, byteArray.Length)
		gz.Flush()
		' Close must come before ToArray so the gzip footer reaches ms; MemoryStream.ToArray still
		' works after the stream is closed.
		gz.Close()
		' Return the compressed stream.
		Return ms.ToArray()
	End Function

	Private Shared Function GzipCompress(ByVal input() As Byte, ByVal len As Integer) As Byte()
		Dim ms As New MemoryStream
		Dim gz As New GZipOutputStream(ms)
		'Write the byte array into a GZipStream
		gz.Write(input, 0, len)
		gz.Flush()
		gz.Close()
		' Return the compressed stream.
		Return ms.ToArray()
	End Function

#End Region

	Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
		' Expect querystring format - ?res=<resource/path>.js[$<resource/path>.js ...]

		Dim asm As Assembly = Nothing
		Dim rs As StreamReader = Nothing
		Dim ins As Stream = Nothing

		Try
			Dim resources As String = context.Request.QueryString("res")
			Dim arRes() As String = resources.Split("$"c)
			' Only the first name decides the type, e.g. "a.js$b.js" gives "js". A name without a
			' dot yields the whole lowercased name, which falls to Case Else.
			Dim ext As String = arRes(0).Substring(arRes(0).LastIndexOf("."c) + 1).ToLower()
			' Each flag only checks that the key has a value, so noCache=0 still turns caching
			' off.
			Dim cacheDuration As Boolean = (context.Request.QueryString("noCache") Is Nothing)
			Dim compress As Boolean = (context.Request.QueryString("noCompress") Is Nothing)
			Dim gzip As Boolean = (context.Request.QueryString("noGzip") Is Nothing)

			context.Response.Clear()

			If cacheDuration Then
				' Specify caching to client.
				context.Response.Cache.SetExpires(Date.Now.AddHours(cacheHoursDuration))
			End If

			' The same flag drives this header and the compression in each branch, so the declared
			' encoding matches the body.
			If gzip Then
				' Specify gzip mime type so that client decompresses response.
				context.Response.AppendHeader("Content-Encoding", "gzip")
			End If

			asm = Assembly.GetExecutingAssembly()

			Select Case ext
				Case "gif"
					' GIF Response Handler
					context.Response.ContentType = "image/gif"
					resources = BusyBox.ImageResourcePath + resources
					' The Type overload scopes the name by WebControl's namespace. If nothing
					' matches, ins is Nothing, the Length read below throws, and the request ends
					' with no body.
					ins = asm.GetManifestResourceStream(GetType(WebControl), resources)

					Dim intLen As Integer = Convert.ToInt32(ins.Length)
					Dim bytes(intLen - 1) As Byte
					ins.Read(bytes, 0, intLen)
					If gzip Then
						Dim bytesGzip() As Byte = ResourceHttpHandler.GzipCompress(bytes, intLen)
						context.Response.OutputStream.Write(bytesGzip, 0, bytesGzip.Length)
					Else
						context.Response.OutputStream.Write(bytes, 0, intLen)
					End If
				Case "png"
					' PNG Response Handler
					context.Response.ContentType = "image/png"
					resources = BusyBox.ImageResourcePath + resources
					ins = asm.GetManifestResourceStream(GetType(WebControl), resources)

					Dim intLen As Integer = Convert.ToInt32(ins.Length)
					Dim bytes(intLen - 1) As Byte
					ins.Read(bytes, 0, intLen)
					If gzip Then
						Dim bytesGzip() As Byte = ResourceHttpHandler.GzipCompress(bytes, intLen)
						context.Response.OutputStream.Write(bytesGzip, 0, bytesGzip.Length)
					Else
						context.Response.OutputStream.Write(bytes, 0, intLen)
					End If
				Case "js"
					' JS Response Handler
					context.Response.ContentType = "text/javascript"
					Dim js As New StringBuilder
					For Each resourceFragment As String In arRes
						resources = BusyBox.ScriptResourcePath + resourceFragment
						' Closing the previous reader before opening the next leaves only the last
						' one for Finally to close.
						If Not rs Is Nothing Then rs.Close()
						rs = New StreamReader(asm.GetManifestResourceStream(GetType(WebControl), resources))
						' The newline keeps the last line of one script from joining the first
						' line of the next.
						js.Append(rs.ReadToEnd()).Append(Environment.NewLine)
					Next
					Dim s As String = js.ToString
					If compress Then
						Dim cmpr As New JavascriptCompressor(True)
						s = cmpr.Compress(s)
					End If
					If gzip Then
						' BinaryWrite sends the gzip bytes unchanged; Response.Write is used only
						' for plain text.
						context.Response.BinaryWrite(ResourceHttpHandler.GzipCompress(s))
					Else
						context.Response.Write(s)
					End If
				' An empty or unknown extension writes no body, though the headers set above still
				' apply.
				Case ""
				Case Else
			End Select
		Catch
		Finally
			If Not rs Is Nothing Then rs.Close()
			If Not ins Is Nothing Then ins.Close()
		End Try
	End Sub

	Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
		Get
			' Reuse across requests works because the handler keeps no instance fields; all state
			' lives in locals.
			Return True
		End Get
	End Property

End Class
End Namespace

' Exposes the FTP client held by the originating request as a WebResponse. The stream comes from
' the client's data connection. Closing finishes a RETR download by checking the server's
' completion reply, and the client is disconnected whether or not that check succeeds.
Imports System.Net
Imports MimeVex.Web.UI.Ftp.Commands

Namespace Web.UI.Ftp
Public Class FtpWebResponse
	Inherits WebResponse

	Dim ftpWebRequest As FtpWebRequest

	' Allow only internal code to construct response objects
	Friend Sub New(ByVal ftpWebRequest As FtpWebRequest)
		Me.ftpWebRequest = ftpWebRequest
	End Sub

	Public Overrides Sub Close()
		Try
			Try

				If ftpWebRequest.Method = "RETR" Then CompleteDownload()

			Catch ex As Exception
				' Download failures surface as WebException, keeping the original as the inner
				' exception.
				Throw New System.Net.WebException(ex.Message, ex)
			End Try
		Finally
			ftpWebRequest.FtpClient.Disconnect()
		End Try
	End Sub

	Private Sub CompleteDownload()
		Dim ex As System.Exception = Nothing

		' disconnect the data connection.
		Try
			' A failure here is held so the server's reply is still read; a negative reply is
			' thrown in preference to this stored error.
			ftpWebRequest.FtpClient.FtpDataConnection.Disconnect()
		Catch ex2 As System.Exception
			ex = ex2
		End Try

		Dim cmdReply As FtpCommandReply = ftpWebRequest.FtpClient.FtpCommandConnection.Receive()

		If Not cmdReply.IsPositiveCompletionReply Then
			Dim cmdReplyFailureMsg As String = "Failed to download - " & cmdReply.ToString
			Ftp.Trace(cmdReplyFailureMsg)
			Throw New FtpException(cmdReplyFailureMsg, cmdReply)
		End If

		If ex IsNot Nothing Then Throw ex
	End Sub

	Public Sub Dispose()

		ftpWebRequest.FtpClient.Disconnect()

	End Sub

	Public Overrides Function GetResponseStream() As System.IO.Stream
		Return ftpWebRequest.FtpClient.FtpDataConnection.Stream
	End Function

End Class

End Namespace

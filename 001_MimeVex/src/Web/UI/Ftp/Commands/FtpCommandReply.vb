Imports System.Text.RegularExpressions

Namespace Web.UI.Ftp.Commands
Public Class FtpCommandReply
	' Summary:
	'     Set ReplyCode to 3 for an intermediate Positive Indication. 
	'     The requested action is being initiated; expect another reply before proceeding
	'     with a new command. 
	Const positiveIntermediateDigit As Integer = 3

	' Summary:
	'     Set ReplyCode to 1 for a Preliminary Positive Indication. The requested action
	'     is being initiated; expect another reply before proceeding with a new command.
	'     (The user-process sending another command before the completion reply would
	'     be in violation of protocol; but server-FTP processes should queue any commands
	'     that arrive while a preceding command is in progress.) This type of reply
	'     can be used to indicate that the command was accepted and the user-process
	'     may now pay attention to the data connections, for implementations where Simultaneous
	'     monitoring is difficult.
	Const positivePreliminaryDigit As Integer = 1

	' Summary:
	'     Set ReplyCode to 2 for a Completion Positive Indication. The requested action
	'     has been successfully completed. A new request may be initiated.
	Const positiveCompletionDigit As Integer = 2

	' Summary:
	'     Set ReplyCode to 4 for a Transient Negative Indication. The command was not
	'     accepted and the requested action did not take place; but the error condition
	'     is temporary and the action may be requested again
	Const transientNegativeDigit As Integer = 4

	' Summary:
	'     Set ReplyCode to 5 for a Permanent Negative Indication. The command was not
	'     accepted and the requested action did not take place.
	Const permanentNegativeDigit As Integer = 5

	' Summary:
	'     Reply code sent when the transfer was aborted
	Friend Const transferAbortedReplyCode As Integer = 426

	' Summary:
	'     Set ReplyCode to code number
	Private replyCodeValue As Integer

	' Summary:
	'     reply text
	Private textValue As String

	''' <summary>
	''' This constructor leaves the code at 0, which matches none of the Is...Reply checks.
	''' </summary>
	Sub New()
		Ftp.ShowNagDialog()
	End Sub

	Sub New(ByVal reply As String)
		' The first run of digits anywhere in the reply becomes the code. For "226 Transfer
		' complete" the code is 226.
		Dim re As New Regex("\d+")

		Dim matchResult As Match = re.Match(reply)
		If Not matchResult.Success Then
			Dim invalidReplySyntaxErrorMsg As String = "The reply syntax is invalid - " & reply
			Ftp.Trace(invalidReplySyntaxErrorMsg)
			Throw New FtpException(invalidReplySyntaxErrorMsg)
		End If

		Try
			' A digit run too long for Integer overflows here and surfaces as an FtpException
			' instead.
			replyCodeValue = Integer.Parse(matchResult.Value)
		Catch ex As Exception
			Dim nonParsableReplyCodeErrorMsg As String = "The reply code syntax is invalid - " & reply
			Ftp.Trace(nonParsableReplyCodeErrorMsg)
			Throw New FtpException(nonParsableReplyCodeErrorMsg, ex)
		End Try

		' The text is everything after the digits, including the separating space. "226 Transfer
		' complete" gives " Transfer complete".
		Me.textValue = reply.Substring(matchResult.Index + matchResult.Length)
	End Sub

	Function IsPermanentNegativeReply() As Boolean
		' Each check compares the hundreds digit: 550 \ 100 = 5. Codes below 100 or from 600 up
		' match none of them.
		Return (replyCodeValue \ 100 = permanentNegativeDigit)
	End Function

	Function IsPositiveCompletionReply() As Boolean
		Return (replyCodeValue \ 100 = positiveCompletionDigit)
	End Function

	Function IsPositiveIntermediateReply() As Boolean
		Return (replyCodeValue \ 100 = positiveIntermediateDigit)
	End Function

	Function IsPositivePreliminaryReply() As Boolean
		Return (replyCodeValue \ 100 = positivePreliminaryDigit)
	End Function

	Function IsTransientNegativeReply() As Boolean
		Return (replyCodeValue \ 100 = transientNegativeDigit)
	End Function

	Public Overrides Function ToString() As String
		' The output always ends with CR LF.
		Return replyCodeValue.ToString & " " & (textValue & vbCr & vbLf)
	End Function

	Public Overridable Function ToTraceString() As String
		Return ToString()
	End Function

	Property ReplyCode() As Integer
		Get
			Return replyCodeValue
		End Get
		Set(ByVal value As Integer)
			replyCodeValue = value
		End Set
	End Property

	Property Text() As String
		Get
			Return textValue
		End Get
		Set(ByVal value As String)
			textValue = value
		End Set
	End Property

End Class
End Namespace

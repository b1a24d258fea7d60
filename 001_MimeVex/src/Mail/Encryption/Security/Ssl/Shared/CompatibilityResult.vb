Imports System.Net.Sockets
Namespace Mail.Encryption.Security.Ssl.Shared
	''' <summary>
	''' Pairs a RecordLayer with an SslRecordStatus. Both fields are public and writable, and the
	''' constructor sets them in argument order.
	''' </summary>
	Friend Structure CompatibilityResult
		Public RecordLayer As RecordLayer
		Public Status As SslRecordStatus
		Public Sub New(rl As RecordLayer, recordStatus As SslRecordStatus)
			Me.RecordLayer = rl
			Me.Status = recordStatus
		End Sub
	End Structure
End Namespace

Imports System
Imports System.ComponentModel

Namespace Mail.Imap
	' Summary:
	' Collection of Mailbox objects.
	Public Class MailboxCollection
		Inherits MimeVex.Mail.Common.Collection
		''' <summary>
		''' Appends to pArray, which comes from the base Collection, without checking for Nothing or
		''' duplicates.
		''' </summary>
		Public Sub Add(MailboxObj As Mailbox)
			pArray.Add(MailboxObj)
		End Sub

		' indexers
		Default Public Overloads ReadOnly Property Item(i As Integer) As Mailbox
			Get
				' The cast throws if the stored item at index i is not a Mailbox, and a bad index
				' fails inside pArray.
				Return CType(pArray.Item(i), Mailbox)
			End Get
		End Property

		' constructor
		Public Sub New()

		End Sub
	End Class

#Region "Imap4ConnectionException"
	''' <summary>
	''' Connection error for IMAP4, carrying a message and, optionally, the inner exception that
	''' caused it.
	''' </summary>
	Public Class IMAP4ConnectionException
		Inherits Exception
		Public Sub New(s As String)
			MyBase.New(s)
		End Sub
		Public Sub New(s As String, e As Exception)
			MyBase.New(s, e)
		End Sub
	End Class
#End Region
End Namespace

Imports System
Imports System.ComponentModel

Namespace Mail.Imap

	Public Class MailboxStatus
		Public Sub New()
		End Sub
		''' <summary>
		''' Shared by every instance. It strips the parentheses that stick to the first key and the
		''' last value of a STATUS list.
		''' </summary>
		Private Shared trimmer_() As Char = New Char() {"("c, ")"c}
		Friend mailbox_ As String = ""
		Friend messageCount_ As Integer = 0
		Friend recentCount_ As Integer = 0
		Friend uidNext_ As UInteger = 0
		Friend uidValidity_ As UInteger = 0
		Friend unseenCount_ As Integer = 0
		''' <summary>
		''' Splits param on single spaces and reads the tokens as key/value pairs. Example:
		''' "(MESSAGES 12 UNSEEN 3)" gives "(MESSAGES","12","UNSEEN","3)", so messageCount_ becomes
		''' 12 and unseenCount_ becomes 3. Keys it does not recognise are skipped, and fields whose
		''' keys are absent keep their earlier values.
		''' </summary>
		Friend Sub parse(param As String, name As String)
			Dim t As String = param
			Dim temp() As String =
			t.Split(New [Char]() {" "c})
			Dim i As Integer
			mailbox_ = name
			i = 0
			' Advances two tokens at a time, so the input must alternate key and value. A doubled
			' space makes an empty token, which shifts every pair that follows. A recognised key
			' in the last position has no value and indexes past the array.
			While i < temp.GetUpperBound(0) + 1
				' Keys are upper-cased before comparing, so "unseen" and "UNSEEN" both match.
				Dim key As String = temp(i).Trim(trimmer_).ToUpper()
				If key = "UIDNEXT" Then
					' Convert throws FormatException for a value that is not numeric. The UID
					' fields use UInt32, so a negative value throws OverflowException.
					uidNext_ = Convert.ToUInt32(temp(i + 1).Trim(trimmer_))
				End If
				If key = "MESSAGES" Then
					messageCount_ = Convert.ToInt32(temp(i + 1).Trim(trimmer_))
				End If
				If key = "RECENT" Then
					recentCount_ = Convert.ToInt32(temp(i + 1).Trim(trimmer_))
				End If
				If key = "UIDVALIDITY" Then
					uidValidity_ = Convert.ToUInt32(temp(i + 1).Trim(trimmer_))
				End If
				If key = "UNSEEN" Then
					unseenCount_ = Convert.ToInt32(temp(i + 1).Trim(trimmer_))
				End If
				i += 2
			End While
		End Sub

		' properties
		Public ReadOnly Property Mailbox() As String
			Get
				Return mailbox_
			End Get
		End Property
		Public ReadOnly Property MessageCount() As Integer
			Get
				Return messageCount_
			End Get
		End Property
		Public ReadOnly Property RecentCount() As Integer
			Get
				Return recentCount_
			End Get
		End Property
		Public ReadOnly Property UIDNext() As UInteger
			Get
				Return uidNext_
			End Get
		End Property
		Public ReadOnly Property UIDValidity() As UInteger
			Get
				Return uidValidity_
			End Get
		End Property
		Public ReadOnly Property UnseenCount() As Integer
			Get
				Return unseenCount_
			End Get
		End Property
	End Class
End Namespace

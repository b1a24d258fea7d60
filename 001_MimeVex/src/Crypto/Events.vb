' Defines two read-only result holders: one pairs a password-check outcome with a message, and the
' other pairs an arbitrary key with an error message.
Imports System

Namespace Crypto
Public Class EventPasswordValidation
	Dim _message As String
	Dim _PasswordValidation As Boolean
	''' <summary>
	''' Leaves Message as Nothing and Valid as False.
	''' </summary>
	Public Sub New()
	End Sub
	Public Sub New(ByVal valid As Boolean, ByVal message As String)
		Me._message = message
		Me._PasswordValidation = valid
	End Sub
	Public ReadOnly Property Message() As String
		Get
			Return _message
		End Get
	End Property
	Public ReadOnly Property Valid() As Boolean
		Get
			Return _PasswordValidation
		End Get
	End Property
End Class
Public Class EventError

	Dim _key As Object
	Dim _message As String

	''' <summary>
	''' Leaves both Key and Message as Nothing.
	''' </summary>
	Public Sub New()
	End Sub

	Public Sub New(ByVal key As Object, ByVal message As String)
		Me._message = message
		Me._key = key
	End Sub

	Public ReadOnly Property Key() As Object
		Get
			Return _key
		End Get
	End Property

	Public ReadOnly Property Message() As String
		Get
			Return _message
		End Get
	End Property

End Class
End Namespace

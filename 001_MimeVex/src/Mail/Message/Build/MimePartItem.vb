Imports System

Namespace Mail.Message.Build

	Friend Class MimePartItem
		Inherits MimePart
		Public Sub New()
		End Sub
		Private contentID_ As String
		Public Property ContentID() As String
			Get
				Return contentID_
			End Get
			Set
				contentID_ = Value
			End Set
		End Property

		Private displayName_ As String
		''' <summary>
		''' Setting Data fills an empty DisplayName from the text after the last backslash or slash.
		''' For example, "C:\docs\a.pdf" gives "a.pdf". A value with neither separator leaves the
		''' name unchanged.
		''' </summary>
		Public Overrides Property Data() As String
			Get
				Return data_
			End Get
			Set
				data_ = Value
				If data_ IsNot Nothing Then
					' A non-empty name that is already set is kept. Setting DisplayName after Data
					' replaces the derived name.
					If displayName_ Is Nothing OrElse displayName_.Length = 0 Then
						Dim pos As Integer = data_.LastIndexOfAny(New Char() {"\"c, "/"c})
						If pos <> -1 Then
							displayName_ = data_.Substring(pos + 1)
						End If
					End If
				End If
			End Set
		End Property

		Public Property DisplayName() As String
			Get
				Return displayName_
			End Get
			Set
				displayName_ = Value
			End Set
		End Property
	End Class

End Namespace

Namespace RapidSpell
	''' <summary>
	''' A word and its position in the text.
	''' </summary>
	Public Class WordOccurrence
		''' <summary>
		''' Start and end positions are stored as given. Nothing checks their order or range, and
		''' the Get methods and properties read the same fields.
		''' </summary>
		Private caretEnd As Integer
		Private caretStart As Integer
		Private _word As String

		''' <summary>
		''' Creates a WordOccurance object
		''' </summary>
		''' <param name="word">The word that is to be marked</param>
		''' <param name="caretStart">The start position </param>
		''' <param name="caretEnd">The end position</param>
		Public Sub New(ByVal word As String, ByVal caretStart As Integer, ByVal caretEnd As Integer)
			Me._word = word
			Me.caretStart = caretStart
			Me.caretEnd = caretEnd
		End Sub

		Public Function GetEndPosition() As Integer
			Return Me.caretEnd
		End Function

		Public Property EndPosition() As Integer
			Get
				Return Me.caretEnd
			End Get
			Set(ByVal value As Integer)
				Me.caretEnd = value
			End Set
		End Property

		Public Function GetStartPosition() As Integer
			Return Me.caretStart
		End Function

		Public Property StartPosition() As Integer
			Get
				Return Me.caretStart
			End Get
			Set(ByVal value As Integer)
				Me.caretStart = value
			End Set
		End Property

		Public Function GetWord() As String
			Return Me._word
		End Function

		Public Property Word() As String
			Get
				Return Me._word
			End Get
			Set(ByVal value As String)
				Me._word = value
			End Set
		End Property
	End Class

	''' <summary>
	'''	LinkedList Node holding the bad words
	''' </summary>
	Public Class BadWord
		Inherits WordOccurrence

		''' <summary>
		''' Reason codes for a bad word. Any other integer is also accepted by the four-argument
		''' constructor.
		''' </summary>
		Public Shared REASON_DUPLICATE As Integer = 1
		Public Shared REASON_SPELLING As Integer = 2

		''' <summary>
		''' Words built with the three-argument constructor are spelling errors.
		''' </summary>
		Private _reason As Integer = REASON_SPELLING
		''' <summary>
		''' Constuctor to build a node with all the needed information
		''' </summary>
		''' <param name="word">Word</param>
		''' <param name="caretStart">Start position</param>
		''' <param name="caretEnd">End Position</param>
		Public Sub New(ByVal word As String, ByVal caretStart As Integer, ByVal caretEnd As Integer)
			MyBase.New(word, caretStart, caretEnd)
		End Sub

		Public Sub New(ByVal word As String, ByVal caretStart As Integer, ByVal caretEnd As Integer, ByVal reason As Integer)
			MyBase.New(word, caretStart, caretEnd)
			' Stored without checking it against the two codes.
			Me._reason = reason
		End Sub

		Public Function GetReason() As Integer
			Return Me._reason
		End Function

		''' <summary>
		''' The reason cannot change after construction.
		''' </summary>
		Public ReadOnly Property Reason() As Integer
			Get
				Return Me._reason
			End Get
		End Property
	End Class
End Namespace

Namespace Web.UI.XGrid.Collections
Public Class ValuePair

#Region "Private Members"

	Private _display As String = ""
	Private _value As String = ""

#End Region

#Region "Instantiation"

	Public Sub New()

	End Sub

	Public Sub New(ByVal pair As String)
		FromString(pair)
	End Sub

#End Region

#Region "Public Methods"

	''' <summary>
	''' The first and last characters are dropped as braces without checking them. Keys may come in
	''' either order, and any parts after the second comma are ignored. Text must not contain commas
	''' or colons.
	''' </summary>
	Public Sub FromString(ByVal pair As String)
		'If pair is a string in the form {value:'1',display:'John Smith'}
		Try
			Dim pairs As String() = pair.Substring(1, pair.Length - 2).Split(New Char() {","c})
			Me.ParseValue(pairs(0))
			Me.ParseValue(pairs(1))
		Catch
			Throw New Exception("The pair [" & pair & "] could be parsed by ValuePair. The correct format for a pair is {value:'1',display:'John Smith'}")
		End Try
	End Sub

	Private Sub ParseValue(ByVal s As String)
		'Here we parse values of the form value:'1' or display:'John Smith'
		Dim arr As String() = s.Split(New Char() {":"c})
		' Keys must match exactly and are case-sensitive. A space after the comma makes " display"
		' fail.
		Select Case arr(0)
			Case "value"
				_value = StripQuotes(arr(1))			'Here we pass values to strip quote marks off the string
			Case "display"
				_display = StripQuotes(arr(1))
			Case Else
				Throw (New Exception("The string [" & s & "] from a pair could be parsed by ValuePair. The correct format for a pair is {value:'1',display:'John Smith'}"))
		End Select
	End Sub

	''' <summary>
	''' Only the first character is tested; when it is a quote, both ends are cut whatever the last
	''' character is. An empty string throws.
	''' </summary>
	Private Function StripQuotes(ByVal s As String) As String
		'Strips quote marks from values that are passed
		If Not s.Chars(0) = "'"c AndAlso Not s.Chars(0) = """"c Then
			Return s
		End If
		Return s.Substring(1, s.Length - 2)
	End Function

#End Region

#Region "Overrides"

	''' <summary>
	''' Quotes inside the values are written unescaped.
	''' </summary>
	Public Overrides Function ToString() As String
		'In text format, this is the same format as used in the FromString Method.
		'So the string would be in the form "{value:'1',display:'John Smith'}"
		Return "{value:'" & _value & "',display:'" & _display & "'}"
	End Function

#End Region

#Region "Public Properties"

	Public Property Display() As String
		Get
			Return _display
		End Get
		Set(ByVal Value As String)
			_display = Value
		End Set
	End Property

	Public Property Value() As String
		Get
			Return _value
		End Get
		Set(ByVal Value As String)
			_value = Value
		End Set
	End Property

#End Region

End Class
End Namespace

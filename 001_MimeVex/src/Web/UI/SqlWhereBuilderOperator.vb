' Describes one operator for a SQL where-clause builder as four strings: an id, display text, the
' div used to enter its value, and a SQL template. The class is serializable, and its
' parameterless constructor leaves every property Nothing until it is set.
Namespace Web.UI
	<Serializable()> _
	Public Class SqlWhereBuilderOperator

		Public Sub New()
		End Sub

		Public Sub New(ByVal id As String, ByVal text As String, ByVal valueEntryDiv As String, ByVal sqlTemplate As String)
			Me.Id = id
			Me.Text = text
			Me.ValueEntryDiv = valueEntryDiv
			Me.SqlTemplate = sqlTemplate
		End Sub

		Private _id As String
		Public Property Id() As String
			Get
				Return _id
			End Get
			Set(ByVal value As String)
				_id = value
			End Set
		End Property

		Private _text As String
		Public Property Text() As String
			Get
				Return _text
			End Get
			Set(ByVal value As String)
				_text = value
			End Set
		End Property

		Private _valueEntryDiv As String
		Public Property ValueEntryDiv() As String
			Get
				Return _valueEntryDiv
			End Get
			Set(ByVal value As String)
				_valueEntryDiv = value
			End Set
		End Property

		Private _sqlTemplate As String
		''' <summary>
		''' Template text for the SQL fragment; this class only stores it and neither fills it in
		''' nor checks it.
		''' </summary>
		Public Property SqlTemplate() As String
			Get
				Return _sqlTemplate
			End Get
			Set(ByVal value As String)
				_sqlTemplate = value
			End Set
		End Property
	End Class
End Namespace

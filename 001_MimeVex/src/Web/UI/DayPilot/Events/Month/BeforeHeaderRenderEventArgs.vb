' Holds values for one month view header. DayOfWeek can only be filled by code in the same
' assembly through its Friend field, while BackgroundColor and InnerHTML start as Nothing and the
' receiver may set them.
Namespace Web.UI.DayPilot.Events.Month
	Public Class BeforeHeaderRenderEventArgs
		Inherits EventArgs

		Private _backgroundColor As String
		Friend _dayOfWeek As DayOfWeek
		Private _innerHTML As String

#Region "Properties"

		Public Property BackgroundColor() As String
			Get
				Return _backgroundColor
			End Get
			Set(ByVal value As String)
				_backgroundColor = value
			End Set
		End Property

		Public ReadOnly Property DayOfWeek() As DayOfWeek
			Get
				Return _dayOfWeek
			End Get
		End Property

		Public Property InnerHTML() As String
			Get
				Return _innerHTML
			End Get
			Set(ByVal value As String)
				_innerHTML = value
			End Set
		End Property

#End Region


#Region "Constructors"

		Public Sub New()

		End Sub 'New

#End Region
	End Class
End Namespace

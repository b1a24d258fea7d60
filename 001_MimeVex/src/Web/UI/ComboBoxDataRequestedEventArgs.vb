' Carries the filter text and the start index and count of requested items.
Imports System

Namespace Web.UI
Public Class ComboBoxDataRequestedEventArgs
	Inherits EventArgs
	
	Public Filter As String
	Public StartIndex As Integer
	Public NumItems As Integer

End Class

End Namespace

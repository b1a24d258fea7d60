Imports System

Namespace GoWeb
	' ==========================================================

	#Region "GoSelectionEventArgs"
	''' <summary>
	''' Contains data about events that occur when a GoObject is selected or
	''' deselected.
	''' </summary>
	<Serializable()>
	Public Class GoSelectionEventArgs
		Inherits EventArgs
		''' <summary>
		''' Holds the object selected or deselected; the setter allows replacing it after
		''' construction.
		''' </summary>
		Public Sub New(ByVal obj As GoObject)
			myObject = obj
		End Sub

		Private myObject As GoObject
		Public Property GoObject() As GoObject
			Get
				Return myObject
			End Get
			Set
				myObject = value
			End Set
		End Property
	End Class
	#End Region

End Namespace

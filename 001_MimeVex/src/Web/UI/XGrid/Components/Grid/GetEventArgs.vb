' Carries one grid data request: the starting record index and row count go to the DataEventArgs
' base, and the data source id, search string and sort request sit beside them. All three stay
' writable after construction, so a handler can change them before the data is fetched.
Option Explicit On
Option Strict Off
#Region " Imports "

Imports System.Web.UI
Imports MimeVex.Web.UI.XGrid.Components.Model
#End Region


Namespace Web.UI.XGrid.Components.Grid

	Public Class GetEventArgs : Inherits DataEventArgs
		Friend Sub New(ByVal startingRecordIndex As Integer, ByVal NumRowsRequested As Integer, ByVal DataSourceId As String, ByVal SortRequest As SortRequest)
			MyBase.New(startingRecordIndex, NumRowsRequested)
			m_dataSourceId = DataSourceId
			m_sortRequest = SortRequest
		End Sub

		''' <summary>
		''' The constructor always assigns this field, even when the argument is Nothing, so
		''' "_default" is replaced as soon as an instance is created.
		''' </summary>
		Private m_dataSourceId As String = "_default"
		Public Property DataSourceId() As String
			Get
				Return m_dataSourceId
			End Get
			Set(ByVal Value As String)
				m_dataSourceId = Value
			End Set
		End Property
		Private m_searchString As String = String.Empty
		Public Property SearchString() As String
			Get
				Return m_searchString
			End Get
			Set(ByVal Value As String)
				m_searchString = Value
			End Set
		End Property
		Private m_sortRequest As sortRequest
		Public Property Sort() As SortRequest
			Get
				Return m_sortRequest
			End Get
			Set(ByVal Value As SortRequest)
				m_sortRequest = Value
			End Set
		End Property
	End Class

End Namespace

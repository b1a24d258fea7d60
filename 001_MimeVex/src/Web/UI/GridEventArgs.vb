' Plain event-argument classes carry a grid item, column, control, expression or index from the
' grid to its event handlers. Each value is set once through the class's constructor. A few
' classes have fields their constructor leaves empty, such as DataSource, Groups and TotalCount,
' and a handler fills these for the grid to read back. GridDataCondition pairs a field name with a
' value and renders the pair as a SQL filter clause. GridNeedGroupsEventArgs and
' GridNeedGroupDataEventArgs hold those conditions in their Where collection.
Namespace Web.UI
	Public Class GridItemEventArgs
		Inherits EventArgs
		Public Item As GridItem

		Public Sub New(ByVal oItem As GridItem)
			Me.Item = oItem
		End Sub
	End Class
	Public Class GridItemCommandEventArgs
		Inherits EventArgs
		Public Item As GridItem
		Public Control As System.Web.UI.Control

		Public Sub New(ByVal oItem As GridItem, ByVal oControl As System.Web.UI.Control)
			Me.Item = oItem
			Me.Control = oControl
		End Sub
	End Class
	Public Class GridItemContentCreatedEventArgs
		Inherits EventArgs
		Public Item As GridItem
		Public Column As GridColumn
		Public Content As System.Web.UI.Control

		Public Sub New(ByVal oItem As GridItem, ByVal oColumn As GridColumn, ByVal oContent As System.Web.UI.Control)
			Me.Item = oItem
			Me.Column = oColumn
			Me.Content = oContent
		End Sub
	End Class
	Public Class GridItemDataBoundEventArgs
		Inherits EventArgs
		Public Item As GridItem
		Public DataItem As Object

		Public Sub New(ByVal oItem As GridItem, ByVal oDataItem As Object)
			Me.Item = oItem
			Me.DataItem = oDataItem
		End Sub
	End Class
	Public Class GridItemCheckChangedEventArgs
		Inherits EventArgs
		Public Item As GridItem
		Public Column As GridColumn
		Public [Checked] As Boolean

		Public Sub New(ByVal oItem As GridItem, ByVal oColumn As GridColumn, ByVal bChecked As Boolean)
			Me.Item = oItem
			Me.Column = oColumn
			Me.Checked = bChecked
		End Sub
	End Class
	Public Class GridFilterCommandEventArgs
		Inherits EventArgs
		Public FilterExpression As String

		Public Sub New(ByVal sExpression As String)
			Me.FilterExpression = sExpression
		End Sub
	End Class
	Public Class GridGroupCommandEventArgs
		Inherits EventArgs
		Public GroupExpression As String

		Public Sub New(ByVal sExpression As String)
			Me.GroupExpression = sExpression
		End Sub
	End Class
	Public Class GridPageIndexChangedEventArgs
		Inherits EventArgs
		Public NewIndex As Integer

		Public Sub New(ByVal iNewIndex As Integer)
			Me.NewIndex = iNewIndex
		End Sub
	End Class
	Public Class GridScrollEventArgs
		Inherits EventArgs
		Public RecordOffset As Integer

		Public Sub New(ByVal iRecordOffset As Integer)
			Me.RecordOffset = iRecordOffset
		End Sub
	End Class
	Public Class GridColumnReorderEventArgs
		Inherits EventArgs
		Public OldIndex As Integer
		Public NewIndex As Integer

		Public Sub New(ByVal iOldIndex As Integer, ByVal iNewIndex As Integer)
			Me.NewIndex = iNewIndex
			Me.OldIndex = iOldIndex
		End Sub
	End Class
	Public Class GridSortCommandEventArgs
		Inherits EventArgs
		Public SortExpression As String

		Public Sub New(ByVal sExpression As String)
			Me.SortExpression = sExpression
		End Sub
	End Class
	''' <summary>
	''' DataSource is not set by the constructor; it stays Nothing until a handler assigns the child
	''' data for Item.
	''' </summary>
	Public Class GridNeedChildDataSourceEventArgs
		Inherits EventArgs
		Public Item As GridItem
		Public DataSource As Object

		Public Sub New(ByVal oItem As GridItem)
			Me.Item = oItem
		End Sub
	End Class

	''' <summary>
	''' There is no constructor and every field is public. Where and Groups start as empty
	''' collections rather than Nothing, and handlers add to Groups and set TotalCount.
	''' </summary>
	Public Class GridNeedGroupsEventArgs
		Inherits EventArgs
		Public GroupColumn, GroupDirection As String
		Public Where As New GridDataConditionCollection()
		Public Offset, Count As Integer
		Public Groups As New ArrayList
		Public TotalCount As Integer
	End Class

	Public Class GridNeedGroupDataEventArgs
		Inherits EventArgs
		''' <summary>
		''' Where is created with the instance, so conditions can be added to it without a null
		''' check.
		''' </summary>
		Public Where As New GridDataConditionCollection()
		Public SortExpression As String
		Public DataSource As Object
	End Class
	Public Class GridDataCondition
		Public DataFieldName As String
		Public DataFieldValue As Object

		Public Sub New(ByVal sName As String, ByVal oValue As Object)
			Me.DataFieldName = sName
			Me.DataFieldValue = oValue
		End Sub
		Public Function ToSqlString() As String
			' A non-null value becomes a LIKE clause with its single quotes doubled, so name City
			' and value O'Hare give [City] LIKE 'O''Hare'. Any % or _ in the value acts as a LIKE
			' wildcard. A Nothing value gives [City] IS NULL instead.
			If Not Me.DataFieldValue Is Nothing Then
				Return _
					"[" & Me.DataFieldName & "] LIKE '" & Me.DataFieldValue.ToString().Replace("'", "''") & "'"
			Else
				Return _
					"[" & Me.DataFieldName & "] IS NULL"
			End If
		End Function

	End Class
End Namespace

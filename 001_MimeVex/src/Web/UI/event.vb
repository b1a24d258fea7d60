' Defines grid conditional formatting, a designer-editable list of those formats, and client event
' hooks for a scheduler days view. Each format holds a client filter and four row CSS class names,
' and each getter turns Nothing into an empty string. The collection keeps its items in one
' ArrayList and forwards list operations to it, with a typed indexer for callers. The scheduler
' events class stores each handler through inherited GetValue and SetValue calls keyed by the
' property's own name.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Security.Permissions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI
	<ToolboxItem(False)>
	Public Class GridConditionalFormat
		''' <summary>
		''' Backing field for ClientFilter. It stays Nothing until set, and the getter maps Nothing
		''' to an empty string.
		''' </summary>
		Private _filter As String
		Private _hoverRowClass As String
		Private _rowClass As String
		Private _selectedHoverRowClass As String
		Private _selectedRowClass As String
		
		''' <summary>
		''' Returns "" for an unset filter, so callers can test Length without a null check. Setting
		''' Nothing restores that state.
		''' </summary>
		Public Property ClientFilter() As String
			Get
				If Not (Me._filter Is Nothing) Then
					Return Me._filter
				End If
				Return ""
			End Get
			Set(ByVal value As String)
				Me._filter = value
			End Set
		End Property
		
		''' <summary>
		''' Same Nothing-to-empty rule as ClientFilter: after setting Nothing, the getter gives ""
		''' with Length 0.
		''' </summary>
		Public Property HoverRowCssClass() As String
			Get
				If Not (Me._hoverRowClass Is Nothing) Then
					Return Me._hoverRowClass
				End If
				Return ""
			End Get
			Set
				Me._hoverRowClass = value
			End Set
		End Property
		
		Public Property RowCssClass() As String
			Get
				If Not (Me._rowClass Is Nothing) Then
					Return Me._rowClass
				End If
				Return ""
			End Get
			Set
				Me._rowClass = value
			End Set
		End Property
		
		Public Property SelectedHoverRowCssClass() As String
			Get
				If Not (Me._selectedHoverRowClass Is Nothing) Then
					Return Me._selectedHoverRowClass
				End If
				Return ""
			End Get
			Set
				Me._selectedHoverRowClass = value
			End Set
		End Property
		
		Public Property SelectedRowCssClass() As String
			Get
				If Not (Me._selectedRowClass Is Nothing) Then
					Return Me._selectedRowClass
				End If
				Return ""
			End Get
			Set
				Me._selectedRowClass = value
			End Set
		End Property
		
	End Class
	 
	<Editor("System.Windows.Forms.Design.CollectionEditor, System.Design", _
	"System.Drawing.Design.UITypeEditor, System.Drawing"), _
	ToolboxItem(False)>
	Public Class GridConditionalFormatCollection
		Implements System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable
		
		''' <summary>
		''' Sole storage for the collection. Order, duplicates and index bounds follow ArrayList
		''' rules: adding the same format twice stores it twice, and IndexOf returns the first
		''' position.
		''' </summary>
		Private _formats As New System.Collections.ArrayList
		
		''' <summary>
		''' Explicit IList.Item, reached only through an IList reference. The public typed indexer
		''' below is what callers see on the class itself.
		''' </summary>
		Private Property IList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
			Get
				Return Me._formats(index)
			End Get
			Set
				' The cast makes assignment through IList throw InvalidCastException for objects
				' that aren't GridConditionalFormat. Nothing passes the cast.
				Me._formats(index) = CType(value,GridConditionalFormat)
			End Set
		End Property
		
		Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
			Get
				Return Me._formats.Count
			End Get
		End Property
		
		''' <summary>
		''' Synchronization state and lock object come straight from the inner ArrayList, so locking
		''' SyncRoot locks the object the list itself uses.
		''' </summary>
		Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
			Get
				Return Me._formats.IsSynchronized
			End Get
		End Property
		
		Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
			Get
				Return Me._formats.SyncRoot
			End Get
		End Property
		
		Public Sub CopyTo(ByVal ar As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
		End Sub
		
		''' <summary>
		''' Typed indexer whose getter casts stored items back to GridConditionalFormat, so an item
		''' of another type stored through Add or Insert throws here when read.
		''' </summary>
		Default Public Overridable Property Item(ByVal index As Integer) As GridConditionalFormat
			Get
				Return CType(Me._formats(index), GridConditionalFormat)
			End Get
			Set
				Me._formats(index) = value
			End Set
		End Property
		
		Public Sub Remove(ByVal item As Object) Implements System.Collections.IList.Remove
			Me._formats.Remove(item)
		End Sub
		
		Public Sub Insert(ByVal index As Integer, ByVal item As Object) Implements System.Collections.IList.Insert
			Me._formats.Insert(index, item)
		End Sub
		
		''' <summary>
		''' Returns the index where the item landed, which equals the previous Count, for example 2
		''' when two formats were already present.
		''' </summary>
		Public Function Add(ByVal item As Object) As Integer Implements System.Collections.IList.Add
			Return Me._formats.Add(item)
		End Function
		
		Public Sub Clear() Implements System.Collections.IList.Clear
			Me._formats.Clear
		End Sub
		
		Public Function Contains(ByVal item As Object) As Boolean Implements System.Collections.IList.Contains
			Return Me._formats.Contains(item)
		End Function
		
		Public Function IndexOf(ByVal item As Object) As Integer Implements System.Collections.IList.IndexOf
			Return Me._formats.IndexOf(item)
		End Function
		
		''' <summary>
		''' Always False, since the list can grow and shrink.
		''' </summary>
		Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
			Get
				Return False
			End Get
		End Property
		
		Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
			Get
				Return False
			End Get
		End Property
		
		''' <summary>
		''' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the ArrayList.
		''' </summary>
		Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
			Me._formats.RemoveAt(index)
		End Sub
		
		''' <summary>
		''' Enumerates the inner ArrayList directly, so changing the collection during For Each
		''' makes the enumerator throw on its next step.
		''' </summary>
		Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return Me._formats.GetEnumerator
		End Function
		
	End Class

	''' <summary>
	''' Client-side handlers for the days view of a scheduler. Each property reads and writes the
	''' inherited store under a string key equal to its own name.
	''' </summary>
	<TypeConverter(GetType(ClientEventsConverter))> _
	Public Class SchedulerDaysViewClientEvents
		Inherits ClientEvents

		''' <summary>
		''' Persisted as an inner element of the control's markup. NotifyParentProperty makes a
		''' change here mark the parent property as changed in the designer.
		''' </summary>
		<PersistenceMode(PersistenceMode.InnerProperty), DefaultValue(CStr(Nothing)), NotifyParentProperty(True)> _
Public Property AppointmentAddOpen() As ClientEvent
			Get
				Return GetValue("AppointmentAddOpen")
			End Get
			Set(ByVal value As ClientEvent)
				SetValue("AppointmentAddOpen", value)
			End Set
		End Property

		<PersistenceMode(PersistenceMode.InnerProperty), DefaultValue(CStr(Nothing)), NotifyParentProperty(True)> _
Public Property AppointmentModifyOpen() As ClientEvent
			Get
				Return GetValue("AppointmentModifyOpen")
			End Get
			Set(ByVal value As ClientEvent)
				SetValue("AppointmentModifyOpen", value)
			End Set
		End Property

		<PersistenceMode(PersistenceMode.InnerProperty), DefaultValue(CStr(Nothing)), NotifyParentProperty(True)> _
Public Property Load() As ClientEvent
			Get
				Return GetValue("Load")
			End Get
			Set(ByVal value As ClientEvent)
				SetValue("Load", value)
			End Set
		End Property

	End Class
End Namespace

' Keeps an ordered list of GoObject items with no duplicates and no nulls. Every call that really
' changes the list (Add, Remove, Sort) raises the myChanges counter. Both enumerator routes,
' GetEnumerator and Backwards, get the live list, this collection and the counter value current at
' creation. Removal goes through fastRemove, which searches the tail of large lists before the
' whole list.
Imports System
Imports System.Collections

Namespace GoWeb
	<Serializable()>
	Public Class GoCollection
		Implements IGoCollection, ICollection
		Public Sub New()
		End Sub

		Private myObjects As ArrayList = New ArrayList()
		''' <summary>
		''' Counts only real changes: a skipped Add, a missed Remove or a sort of fewer than two
		''' items leaves it alone.
		''' </summary>
		Friend myChanges As Integer

		Public Overridable Sub Add(ByVal obj As GoObject) Implements IGoCollection.Add
			' Contains is a linear search, so each Add costs O(n), and adding an object that is
			' already present does nothing.
			If obj IsNot Nothing AndAlso Not Contains(obj) Then
				myObjects.Add(obj)
				myChanges += 1
			End If
		End Sub

		Public Overridable Sub AddRange(ByVal coll As IGoCollection)
			If coll IsNot Nothing Then
				For Each obj As GoObject In coll
					' Goes through the overridable Add, so a subclass's rules apply to each
					' element.
					Add(obj)
				Next
			End If
		End Sub

		Public Overridable Sub Clear() Implements IGoCollection.Clear
			' Walks from the end and uses the overridable Remove, so overrides see every object.
			Dim i As Integer = myObjects.Count
			While i > 0
				i = i - 1
				Dim obj As GoObject = CType(myObjects(i), GoObject)
				Remove(obj)
				' An override may remove more than one object. Clamping keeps the index in range:
				' with 5 items, i becomes 4; if the list then drops to 2, i becomes 2 and the next
				' pass reads index 1.
				i = System.Math.Min(i, myObjects.Count)
			End While
		End Sub

		Public Overridable Function Contains(ByVal obj As GoObject) As Boolean Implements IGoCollection.Contains
			If obj Is Nothing Then
				Return False
			End If

			Return myObjects.Contains(obj)
		End Function

		Public Overridable Function CopyArray() As GoObject() Implements IGoCollection.CopyArray
			' The upper bound is Count - 1, so with Count 0 this declares arr(-1), an empty array.
			Dim arr(Count - 1) As GoObject
			Me.CopyTo(arr, 0)
			Return arr
		End Function

		Public Overridable Sub CopyTo(ByVal [array] As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
			myObjects.CopyTo([array], index)
		End Sub

		Public Sub CopyTo(ByVal [array]() As GoObject, ByVal index As Integer)
			myObjects.CopyTo([array], index)
		End Sub

		' support fast removal of objects from arraylist
		Friend Shared Function fastRemove(ByVal a As ArrayList, ByVal o As Object) As Integer
			Dim i As Integer = -1

			Dim c As Integer = a.Count
			' For lists over 1000 items, only the last 50 are checked first. With 1200 items, that
			' covers indices 1150 to 1199.
			If c > 1000 Then
				i = a.IndexOf(o, c - 50, 50)
			End If ' only use for large lists

			If i < 0 Then
				' If the tail check misses, or the list is small, the whole list is searched.
				i = a.IndexOf(o)
			End If ' find the object

			If i >= 0 Then
				a.RemoveAt(i)
			End If ' remove it

			' Returns the removed index, or -1 if the object was not found.
			Return i
		End Function

		Public Overridable Function GetEnumerator() As GoCollectionEnumerator
			Dim gce As New GoCollectionEnumerator(myObjects, True)
			gce.myOriginalCollection = Me
			gce.myOriginalChanges = myChanges
			Return gce
		End Function

		Public Overridable Sub Remove(ByVal obj As GoObject) Implements IGoCollection.Remove
			' The counter moves only when the object was found and removed.
			If obj IsNot Nothing AndAlso fastRemove(myObjects, obj) >= 0 Then
				myChanges += 1
			End If
		End Sub

		Friend Sub Sort(ByVal comp As IComparer)
			If myObjects.Count > 1 Then
				myObjects.Sort(comp)
				myChanges += 1
			End If
		End Sub

		Private Function System_Collections_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			Return CType(Me.GetEnumerator(), IEnumerator)
		End Function

		' Properties

		Public Overridable ReadOnly Property Backwards() As GoCollectionEnumerator
			Get
				' Same setup as GetEnumerator, but passes False as the second argument.
				Dim gce As New GoCollectionEnumerator(myObjects, False) With {.myOriginalCollection = Me, .myOriginalChanges = myChanges}
				Return gce
			End Get
		End Property

		Private ReadOnly Property IGoCollection_Backwards() As IEnumerable Implements IGoCollection.Backwards
			Get
				Return CType(Me.Backwards, IEnumerable)
			End Get
		End Property

		Public Overridable ReadOnly Property Count() As Integer Implements IGoCollection.Count, ICollection.Count
			Get
				Return myObjects.Count
			End Get
		End Property

		Public Overridable ReadOnly Property First() As GoObject Implements IGoCollection.First
			Get
				' Returns Nothing for an empty collection, and so does Last.
				If IsEmpty Then
					Return Nothing
				End If

				Return CType(myObjects(0), GoObject)
			End Get
		End Property

		Public Overridable ReadOnly Property IsEmpty() As Boolean Implements IGoCollection.IsEmpty
			Get
				Return myObjects.Count = 0
			End Get
		End Property

		Public Overridable ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
			Get
				Return False
			End Get
		End Property

		Public Overridable ReadOnly Property Last() As GoObject Implements IGoCollection.Last
			Get
				If IsEmpty Then
					Return Nothing
				End If

				Return CType(myObjects(Count - 1), GoObject)
			End Get
		End Property

		Public Overridable ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
			Get
				Return Me
			End Get
		End Property
	End Class
End Namespace

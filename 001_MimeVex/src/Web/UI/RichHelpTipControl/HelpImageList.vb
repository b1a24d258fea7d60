Imports System
Imports System.Web.UI
Imports System.Collections

Namespace Web.UI.RichHelpTipControl
	''' <summary>
	''' This class represents a list of images that accompanies a tooltip.
	''' </summary>
    Public Class HelpImageList
		Implements System.Web.UI.IStateManager, System.Collections.IList, System.Collections.ICollection, System.Collections.IEnumerable


#Region "LinkEnumerator Class - Used internally"
		''' <summary>
		''' Class to support enumeration of the images
		''' </summary>
		Private Class LinkEnumerator
			Implements System.Collections.IEnumerator
			'	private members
			Private _images As ArrayList
			''' <summary>
			''' Count when enumeration started; changes are detected only when Count differs, so
			''' replacing an item in place is not noticed.
			''' </summary>
			Private _initialCount As Integer
			Private _position As Integer

			''' <summary>
			''' Constructor for the enumerator.
			''' </summary>
			''' <param name="images">Reference to the ArrayList that contains the items to be enumerated.</param>
			Public Sub New(ByVal images As ArrayList)
				_position = -1
				_images = images
				_initialCount = _images.Count
			End Sub

			''' <summary>
			''' Advances to the next item in the list.
			''' </summary>
			''' <returns>Boolean indicating success or no more items.</returns>
			Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
				'	make sure we don't have modification of the list being done outside the foreach
				If _initialCount <> _images.Count Then
					Throw New InvalidOperationException("Collection has been modified during enumeration.")
				End If

				'	advance to the next
				_position += 1

				'	if we go past the end of the list return false to signal such
				If _position >= _images.Count Then
					Return False
				End If

				Return True
			End Function

			''' <summary>
			''' Resets enumeration to the beginning.
			''' </summary>
			Public Sub Reset() Implements System.Collections.IEnumerator.Reset
				_position = -1
			End Sub

			''' <summary>
			''' Retrieves the current object in the enumerated list.
			''' </summary>
			Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
				Get
					'	make sure we don't have modification of the list being done outside the foreach
					If _initialCount <> _images.Count Then
						Throw New InvalidOperationException("Collection has been modified during enumeration.")
					End If

					'	if we go past the end of the list throw to signal such
					If _position >= _images.Count Then
						Throw New InvalidOperationException("Value is invalid")
					End If

					Return _images(_position)
				End Get
			End Property
		End Class
#End Region

		Private _images As ArrayList

		''' <summary>
		''' Default constructor
		''' </summary>
		Public Sub New()
			_images = New ArrayList()
		End Sub

		''' <summary>
		''' Tracking starts and the image is marked dirty, so its full state is saved on the next
		''' SaveViewState.
		''' </summary>
		Public Sub Add(ByVal image As HelpImage)
			_images.Add(image)
			image.TrackViewState()
			image.SetDirty()
		End Sub
		Public Sub Clear() Implements IList.Clear
			_images.Clear()
		End Sub

		Public Function Contains(ByVal value As Object) As Boolean Implements IList.Contains
			Return _images.Contains(value)
		End Function

		Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
			_images.CopyTo(array, index)
		End Sub

		Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return New LinkEnumerator(_images)
		End Function
		Public Function IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
			Return _images.IndexOf(value)
		End Function

		Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
			_images.Insert(index, DirectCast(value, HelpImage))
		End Sub

		''' <summary>
		''' Expects the Pair from SaveViewState: First holds each image's state, and only the count
		''' of Second is used. Null leaves the list as it is; otherwise the list is replaced.
		''' </summary>
		Public Sub LoadViewState(ByVal savedState As Object) Implements IStateManager.LoadViewState
			If savedState IsNot Nothing Then
				Dim pair As Pair = DirectCast(savedState, Pair)
				Dim listState As ArrayList = DirectCast(pair.First, ArrayList)
				Dim conts As ArrayList = DirectCast(pair.Second, ArrayList)

				Dim contCount As Integer = conts.Count
				_images = New ArrayList(contCount)

				For i As Integer = 0 To contCount - 1
					Dim tempHelpImage As New HelpImage()
					tempHelpImage.LoadViewState(listState(i))
					' Goes through Add so each restored image is tracked and dirty again for the
					' next save.
					Add(tempHelpImage)
				Next
			End If
		End Sub

		Public Sub Remove(ByVal value As Object) Implements IList.Remove
			_images.Remove(value)
		End Sub

		Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
			_images.RemoveAt(index)
		End Sub

		''' <summary>
		''' IStateManager implementation. Calls SaveViewState on this collection and all contained objects.
		''' </summary>
		Public Function SaveViewState() As Object Implements IStateManager.SaveViewState
			Dim listState As ArrayList = New ArrayList(Count)
			Dim conts As ArrayList = New ArrayList(Count)

			For i As Integer = 0 To Count - 1
				Dim tempHelpImage As HelpImage = DirectCast(_images(i), HelpImage)
				' Marking dirty first makes each image save its whole state, not just changes
				' since tracking began.
				tempHelpImage.SetDirty()
				listState.Add(tempHelpImage.SaveViewState())
				conts.Add(DirectCast(_images(i), HelpImage).ImageUrl)
			Next

			Return New Pair(listState, conts)
		End Function

		''' <summary>
		''' Unlike Add, this neither tracks nor marks dirty. Items must be HelpImage because
		''' SaveViewState casts each one.
		''' </summary>
		Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
			Return _images.Add(value)
		End Function

		Public Sub TrackViewState() Implements IStateManager.TrackViewState

		End Sub

		Public ReadOnly Property Count() As Integer Implements ICollection.Count
			Get
				' Returns 0 while the list is Nothing.
				If _images IsNot Nothing Then
					Return _images.Count
				End If
				Return 0
			End Get
		End Property

		Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
			Get
				Return False
			End Get
		End Property

		Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
			Get
				Return False
			End Get
		End Property

		Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
			Get
				Return False
			End Get
		End Property

		<System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public ReadOnly Property IsTrackingViewState() As Boolean Implements IStateManager.IsTrackingViewState
			Get
				' Always True; TrackViewState does nothing.
				Return True
			End Get
		End Property

		Default Public Overridable Property Item(ByVal index As Integer) As HelpImage
			Get
				Return DirectCast(_images(index), HelpImage)
			End Get
			Set(ByVal value As HelpImage)
				_images(index) = value
			End Set
		End Property

		Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
			Get
				Return Me
			End Get
		End Property

		Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
			Get
				Return _images(index)
			End Get
			Set(ByVal Value As Object)
				_images(index) = DirectCast(Value, HelpImage)
			End Set
		End Property

	End Class
End Namespace

' Keeps an ordered list of Link objects and saves and restores them through ASP.NET view state.
' SaveViewState returns a Pair of two lists: each link's own saved state and its LinkText.
' LoadViewState builds new Link objects from the first list and uses the second only for the
' count. Add tracks and dirties each link, but the IList members act on the inner ArrayList
' directly and skip that step. The private enumerator fails if the count changes during iteration.
#Region " Using directives "
Imports System
Imports System.Collections.Generic
Imports System.Linq

Imports System.Web.UI
Imports System.ComponentModel
Imports System.Resources
#End Region


Namespace Web.UI.RichHelpTipControl

    Public Class LinkList
        Implements IStateManager, IList, ICollection, IEnumerable
        ''' <summary>
        ''' This field is not ReadOnly because LoadViewState replaces it with a fresh list.
        ''' </summary>
        Private _links As New ArrayList
        ''' <summary>
        ''' SyncRoot returns this object, but nothing in the class locks on it, and IsSynchronized
        ''' reports False.
        ''' </summary>
        Private ReadOnly _syncRoot As New Object

        ''' <summary>
        ''' TrackViewState and SetDirty are called on a link only here, not in Insert, the indexer
        ''' setter or IList.Add.
        ''' </summary>
        Public Sub Add(ByVal l As Link)
            _links.Add(l)
            l.TrackViewState()
            l.SetDirty()
        End Sub

        Public Sub Clear() Implements System.Collections.IList.Clear
            _links.Clear()
        End Sub

        Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
            Return _links.Contains(value)
        End Function

        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            _links.CopyTo(array, index)
        End Sub

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New LinkEnumerator(_links)
        End Function

        Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
            Return _links.IndexOf(value)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
            ' Inserts at index, shifting later entries up; index must be from 0 to Count.
            _links.Insert(index, CType(value, Link))
        End Sub

        Public Sub LoadViewState(ByVal savedState As Object) Implements System.Web.UI.IStateManager.LoadViewState
            ' A Nothing savedState leaves the current links untouched.
            If Not savedState Is Nothing Then
                Dim lstate As Pair
                lstate = savedState

                Dim links As ArrayList
                ' savedState must be the Pair built by SaveViewState: First holds the per-link
                ' states and Second holds the link texts.
                links = lstate.First
                Dim vs As ArrayList
                vs = lstate.Second

                Dim count As Integer
                ' The count comes from the text list, which SaveViewState fills to the same length
                ' as the state list.
                count = vs.Count
                ' The existing links are discarded, and each restored Link goes through Add so it
                ' is tracked and marked dirty again.
                _links = New ArrayList(count)
                Dim i As Integer = 0
                While (i < count)
                    Dim l As New Link()
                    l.LoadViewState(links.Item(i))
                    Add(l)
                    i += 1
                End While
            End If
        End Sub

        Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
            _links.Remove(value)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
            _links.RemoveAt(index)
        End Sub

        Public Function SaveViewState() As Object Implements System.Web.UI.IStateManager.SaveViewState
            Dim links As New ArrayList(Count)
            Dim vs As New ArrayList(Count)

            Dim i As Integer = 0
            While (i < Count)
                Dim l As Link
                l = _links.Item(i)
                ' Each link is marked dirty just before its state is taken, on every save and not
                ' only when it was first added.
                l.SetDirty()
                links.Add(l.SaveViewState())
                vs.Add(CType(_links.Item(i), Link).LinkText)
                i += 1
            End While

            ' For two links the result is Pair({state0, state1}, {text0, text1}).
            Dim lstate As New Pair(links, vs)

            Return lstate
        End Function

        Private Function System_Collections_IList_Add(ByVal value As Object) As Integer Implements _
        System.Collections.IList.Add
            ' Unlike Insert and the typed indexer, this adds the value without any cast to Link
            ' and returns the new index.
            Return _links.Add(value)
        End Function

        Public Sub TrackViewState() Implements System.Web.UI.IStateManager.TrackViewState
            ' Nothing is done here, and IsTrackingViewState always returns True.
            Return
        End Sub

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                ' The Nothing check returns 0 rather than throwing when no list is present.
                If Not _links Is Nothing Then
                    Return _links.Count
                End If
                Return 0
            End Get
        End Property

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

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsTrackingViewState() As Boolean Implements System.Web.UI.IStateManager.IsTrackingViewState
            Get
                Return True
            End Get
        End Property

        Default Public Overridable Property Item(ByVal LinkIndex As Integer) As Link
            Get
                Return _links.Item(LinkIndex)
            End Get
            Set(ByVal value As Link)
                ' Replacing an entry this way does not call TrackViewState or SetDirty on the new
                ' link.
                _links.Item(LinkIndex) = value
            End Set
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return _syncRoot
            End Get
        End Property

        Private Property System_Collections_IList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
            Get
                Return _links.Item(index)
            End Get
            Set(ByVal value As Object)
                ' A value that is not a Link fails the CType conversion before the list is
                ' touched.
                _links.Item(index) = CType(value, Link)
            End Set
        End Property

        ''' <summary>
        ''' The enumerator shares the live inner list rather than a copy and remembers its count at
        ''' creation.
        ''' </summary>
        Private Class LinkEnumerator
            Implements System.Collections.IEnumerator
            Private _initialCount As Integer
            Private _links As ArrayList
            Private _position As Integer = -1

            Public Sub New(ByVal links As ArrayList)
                _links = links
                _initialCount = _links.Count
            End Sub

            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                ' Only count changes are detected, so replacing an item through an indexer during
                ' enumeration goes unnoticed.
                If _initialCount <> _links.Count Then
                    Throw New InvalidOperationException("Collection has been modified during enumeration.")
                End If
                _position += 1

                ' With three links, the first three calls move to positions 0, 1 and 2 and return
                ' True, and the fourth moves to 3 and returns False.
                If _position >= _links.Count Then
                    Return False
                End If
                Return True
            End Function

            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                ' Reset does not refresh the count remembered at creation, so a count change still
                ' fails later calls.
                _position = -1
            End Sub

            Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
                Get
                    If _initialCount <> _links.Count Then
                        Throw New InvalidOperationException("Collection has been modified during enumeration.")
                    End If
                    ' Before the first MoveNext the position is -1, which passes this check and
                    ' then fails in the ArrayList lookup.
                    If _position >= _links.Count Then
                        Throw New InvalidOperationException("Value is invalid")
                    End If
                    Return _links.Item(_position)
                End Get
            End Property

        End Class

    End Class
End Namespace

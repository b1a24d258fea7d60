Namespace GoWeb
<Serializable()> _
Public Class GoCopyDelayedsCollection
    Implements ICollection

    ' adds the object if it is not already in the collection
    Public Overridable Sub Add(ByVal obj As Object)
        If (obj IsNot Nothing) Then
            myObjects(obj) = obj
        End If
    End Sub

    ' remove all objects from this collection
    Public Overridable Sub Clear()
        myObjects.Clear()
    End Sub

    ' Determines whether a reference to the object is in this collection
    Public Overridable Function Contains(ByVal obj As Object) As Boolean
        Return obj IsNot Nothing AndAlso myObjects(obj) Is obj
    End Function

    ' Create and return a new array with the objects in this collection
    Public Overridable Function CopyArray() As Object()
        Dim a(Count - 1) As Object
        CopyTo(DirectCast(a, Array), 0)
        Return a
    End Function

    Public Sub CopyTo(ByVal array() As GoObject, ByVal index As Integer)
        CopyTo(DirectCast(array, Array), index)
    End Sub
    ' Copy the objects in this collection to an array
    Public Overridable Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Dim e As IDictionaryEnumerator = myObjects.GetEnumerator()
        Dim i As Integer = index
        While (e.MoveNext)
            array.SetValue(e.Key, i)
            i += 1
        End While
    End Sub

    ' Returns an enumerator that iterates through this collection
    Public Overridable Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return CopyArray().GetEnumerator()
    End Function

    ' removes the object from this collection
    Public Overridable Sub Remove(ByVal obj As Object)
        If (obj IsNot Nothing) Then
            myObjects.Remove(obj)
        End If
    End Sub

    ' Returns the number of objects in this collection
    Public Overridable ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return myObjects.Count
        End Get
    End Property

    ' Returns true if this collection has no objects
    Public Overridable ReadOnly Property IsEmpty() As Boolean
        Get
            Return Count = 0
        End Get
    End Property

    ' Gets a value indicating whether access to this collection 
    ' is synchronized (thread-safe)
    Public Overridable ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return myObjects.IsSynchronized
        End Get
    End Property

    ' May be used to synchronize accesses to this collection
    Public Overridable ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return myObjects
        End Get
    End Property

    Private myObjects As New Hashtable
End Class
End Namespace

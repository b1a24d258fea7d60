' Holds Key objects in a serializable, ordered list and finds them by position or by name, where
' names compare case-insensitively by upper-casing both sides.
Imports System.Collections

Namespace Web.UI

<Serializable()> _
Public Class KeyCollection
    Inherits CollectionBase

    Public Sub Add(ByVal key As Key)
        List.Add(key)
    End Sub
    Public Sub Add(ByVal keyName As String, ByVal keyValue As String)
        List.Add(New Key(keyName, keyValue))
    End Sub

    ''' <summary>
    ''' When names repeat, this returns the first match in insertion order; an unknown name throws
    ''' rather than returning Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As Key
        Get
            name = name.ToUpper()
            For Each key As Key In List
                If key.Name.ToUpper() = name Then
                    Return key
                End If
            Next
            Throw New Exception("Specified Key doen't belong to this collection.")
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Key
        Get
            Return CType(List(index), Key)
        End Get
    End Property


    ''' <summary>
    ''' Uses the same upper-cased comparison as the name indexer.
    ''' </summary>
    Public Function Contains(ByVal name As String) As Boolean
        For Each key As Key In List
            If key.Name.ToUpper() = name.ToUpper() Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' An index outside 0 to Count-1 is silently ignored.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        If Not index >= Count AndAlso Not index < 0 Then
            List.RemoveAt(index)
        End If

    End Sub
End Class
End Namespace

' Typed list of UploadedFileInfo built on CollectionBase's List. IndexOf is the single lookup used
' by the default Item property. It accepts either a position or an item, so the indexer works with
' both.
Imports System.Collections

Namespace Web.UI
Public Class UploadedFileInfoCollection
    Inherits System.Collections.CollectionBase

    Public Function Add(ByVal obj As UploadedFileInfo) As Integer
        Return (List.Add(obj))
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal obj As UploadedFileInfo)
        List.Insert(index, obj)
    End Sub


    Public Sub Remove(ByVal obj As UploadedFileInfo)
        List.Remove(obj)
    End Sub

    Public Function Contains(ByVal obj As UploadedFileInfo) As Boolean
        Return (List.Contains(obj))
    End Function

    Public Sub CopyTo(ByVal array As UploadedFileInfo(), ByVal index As Integer)
        List.CopyTo(array, index)
    End Sub

    Public Function IndexOf(ByVal obj As Object) As Integer
        ' An Integer is taken as the position itself without a range check, so IndexOf(3) returns
        ' 3 and a negative number reads as not found.
        If TypeOf obj Is Integer Then
            Return CType(obj, Integer)
        ElseIf obj Is Nothing Then
            Return -1
        ElseIf TypeOf (obj) Is UploadedFileInfo Then
            For i As Integer = 0 To List.Count - 1
                ' Object.Equals calls the stored item's Equals, so matching is by reference unless
                ' UploadedFileInfo overrides it.
                If Object.Equals(List(i), obj) Then
                    Return i
                End If
            Next
            Return -1
        Else
            Throw New ArgumentException("Only a UploadedFileInfo or an integer is permitted for the indexer.")
        End If
    End Function

    Public Default Property Item(ByVal obj As Object) As UploadedFileInfo
        Get
            Dim index As Integer = Me.IndexOf(obj)
            If index >= 0 Then
                Return CType(List(index), UploadedFileInfo)
            Else
                Return Nothing
            End If
        End Get

        Set(ByVal Value As UploadedFileInfo)
            ' Setting an item that is not found, or a negative index, appends Value instead of
            ' replacing.
            Dim index As Integer = Me.IndexOf(obj)
            If index >= 0 Then
                List(index) = Value
            Else
                Me.Add(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removes only the first equal entry and does nothing if none matches; Nothing or any other
    ''' type throws.
    ''' </summary>
    Public Sub Remove(ByVal obj As Object)
        If TypeOf obj Is UploadedFileInfo Then
            For i As Integer = 0 To List.Count - 1
                If Object.Equals(List(i), obj) Then
                    RemoveAt(i)
                    Return
                End If
            Next
        Else
            Throw New ArgumentException("Only an UploadedFileInfo parameter is permitted.")
        End If
    End Sub
    Public Sub New()
    End Sub

End Class
End Namespace

' A serializable list of Group objects found by name without regard to case, since both sides are
' upper-cased before comparing. Add does not reject duplicate names, so the name indexer returns
' the first match in list order.
Imports System
Imports System.Collections

Namespace Web.UI
    <Serializable()> _
    Public Class GroupCollection
        Inherits CollectionBase
        Public Sub Add(ByVal group As Group)
            List.Add(group)
        End Sub

        Public Sub Add(ByVal name As String)
            List.Add(New Group(name))
        End Sub

        Public Function Contains(ByVal name As String) As Boolean
            For Each grp As Group In List
                name = name.ToUpper
                If grp.Name.ToUpper = name Then
                    Return True
                End If
            Next
            Return False
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Group
            Get
                For Each grp As Group In List
                    If grp.Name.ToUpper = name.ToUpper Then
                        Return grp
                    End If
                Next
                ' A missing name yields Nothing rather than an exception.
                Return Nothing
            End Get
        End Property

        Public Sub Remove(ByVal index As Integer)
            ' Out-of-range indexes are ignored instead of throwing.
            If index < Me.Count AndAlso index >= 0 Then
                List.RemoveAt(index)
            End If
        End Sub

        Public Sub New()
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Group
            Get
                Return CType(List(index), Group)
            End Get
        End Property
    End Class
End Namespace

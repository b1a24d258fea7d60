' Keeps a list of MenuItem objects on top of CollectionBase, with typed add, search, insert,
' remove and indexer members that pass straight to the inner list. It can be built from an
' ArrayList and turned back into one, so callers holding untyped lists can move menu items in and
' out.
Imports System.Collections.Generic

Namespace Web.UI.DayPilot

    Public Class MenuItemCollection
        Inherits CollectionBase

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal items As ArrayList)
            MyBase.New()
            Dim index As Integer
            ' Entries that are not MenuItem, including Nothing, are skipped without error, so the
            ' new collection can be shorter than items.
            For index = 0 To items.Count - 1
                If TypeOf (items(index)) Is MenuItem Then
                    Me.Add(DirectCast(items(index), MenuItem))
                End If
            Next
        End Sub

        Public Function Add(ByVal value As MenuItem) As Integer
            Return List.Add(value)
        End Function

        Public Function Contains(ByVal value As MenuItem) As Boolean
            Return List.Contains(value)
        End Function

        Public Function IndexOf(ByVal value As MenuItem) As Integer
            Return List.IndexOf(value)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal value As MenuItem)
            List.Insert(index, value)
        End Sub

        Public Sub Remove(ByVal value As MenuItem)
            List.Remove(value)
        End Sub

        Default Public Property Item(ByVal index As Integer) As MenuItem
            Get
                Return DirectCast(List.Item(index), MenuItem)
            End Get
            Set(ByVal Value As MenuItem)
                List.Item(index) = Value
            End Set
        End Property

        ' Convert current collection of items to an ArrayList
        Public Function ToArrayList() As ArrayList
            ' A fresh list is built on each call, so adding to it or removing from it leaves this
            ' collection unchanged.
            Dim result As New ArrayList()
            Dim index As Integer
            For index = 0 To Count - 1
                result.Add(List.Item(index))
            Next
            Return result
        End Function

    End Class

End Namespace

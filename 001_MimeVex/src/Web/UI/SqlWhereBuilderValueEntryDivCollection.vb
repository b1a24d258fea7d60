' Keeps an ordered list of SqlWhereBuilderValueEntryDiv objects on top of CollectionBase. The
' typed members forward to the inner List, whose changes pass through the overridden hooks, and
' those hooks throw ArgumentException for any object whose runtime type is not exactly
' SqlWhereBuilderValueEntryDiv. Lookup by Id walks the items in order.
Imports System.Web
Namespace Web.UI
<Serializable()> _
Public Class SqlWhereBuilderValueEntryDivCollection
    Inherits System.Collections.CollectionBase
#Region "Custom Methods"

    ''' <summary>
    ''' Matches by Id instead of by the object itself and stops at the first hit, so duplicate Ids
    ''' still give True, and an empty collection gives False.
    ''' </summary>
    Public Function Contains(ByVal id As String) As Boolean

        For Each div As SqlWhereBuilderValueEntryDiv In Me
            If div.Id = id Then
                Return True
            End If
        Next
        Return False

    End Function

#End Region
#Region "Custom Members of the Class - Business Rules"

    Default Public Property Item _
      (ByVal index As Integer) As SqlWhereBuilderValueEntryDiv
        Get
            ' Items can only enter through List, and the hooks admit only this exact type, so this
            ' cast always succeeds.
            Return CType(List(index), SqlWhereBuilderValueEntryDiv)
        End Get
        Set(ByVal Value As SqlWhereBuilderValueEntryDiv)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As SqlWhereBuilderValueEntryDiv) As Integer
        ' Returns the zero-based position of the new item, for example 0 for the first Add.
        Return List.Add(value)
    End Function

    Public Function IndexOf(ByVal value As SqlWhereBuilderValueEntryDiv) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As SqlWhereBuilderValueEntryDiv)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As SqlWhereBuilderValueEntryDiv)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal value As SqlWhereBuilderValueEntryDiv) As Boolean
        ' Compares with the item's Equals, unlike the Id-based overload above.
        Return List.Contains(value)
    End Function

#End Region
#Region "Custom Methods from CollectionBase"

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' Compares exact types, so a subclass of SqlWhereBuilderValueEntryDiv is rejected too.
        If Not value.GetType() Is System.Type.GetType( _
          "MimeVex.Web.UI.SqlWhereBuilderValueEntryDiv") Then
            Throw New ArgumentException( _
              "value must be of type SqlWhereBuilderValueEntryDiv.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType() Is System.Type.GetType( _
          "MimeVex.Web.UI.SqlWhereBuilderValueEntryDiv") Then
            Throw New ArgumentException( _
              "value must be of type SqlWhereBuilderValueEntryDiv.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, _
      ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType() Is System.Type.GetType( _
          "MimeVex.Web.UI.SqlWhereBuilderValueEntryDiv") Then
            Throw New ArgumentException( _
              "newValue must be of type SqlWhereBuilderValueEntryDiv.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before insert, remove and set, so the other hooks repeat its
    ''' check.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType() Is System.Type.GetType( _
          "MimeVex.Web.UI.SqlWhereBuilderValueEntryDiv") Then
            Throw New ArgumentException( _
              "value must be of type SqlWhereBuilderValueEntryDiv.")
        End If
    End Sub
#End Region
End Class
End Namespace

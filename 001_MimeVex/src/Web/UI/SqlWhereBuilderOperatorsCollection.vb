' A typed list of SqlWhereBuilderOperator items with an optional Id string. The public members
' forward to the inherited list. The overridden hooks check each item's runtime type before it is
' added, inserted, replaced or removed, so a mismatched object raises ArgumentException.
Imports System
Imports System.Collections

Namespace Web.UI

    <Serializable()> _
    Public Class SqlWhereBuilderOperatorsCollection
        Inherits CollectionBase

        Private _id As String
        Public Property Id() As String
            Get
                Return _id
            End Get
            Set(ByVal Value As String)
                _id = Value
            End Set
        End Property

        Public Sub New(ByVal id As String)
            Me.Id = id
        End Sub

        ''' <summary>
        ''' Leaves Id as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Default Public Property Item(ByVal index As Integer) As SqlWhereBuilderOperator
            Get
                ' CType can only fail for stored items of another type, which the hooks below keep
                ' out.
                Return CType(List(index), SqlWhereBuilderOperator)
            End Get
            Set(ByVal Value As SqlWhereBuilderOperator)
                List(index) = Value
            End Set
        End Property

        Public Function Add(ByVal value As SqlWhereBuilderOperator) As Integer
            ' Returns the zero-based position of the new item; OnValidate and OnInsert run first.
            Return List.Add(value)
        End Function

        Public Function IndexOf(ByVal value As SqlWhereBuilderOperator) As Integer
            Return List.IndexOf(value)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal value As SqlWhereBuilderOperator)
            List.Insert(index, value)
        End Sub

        Public Sub Remove(ByVal value As SqlWhereBuilderOperator)
            List.Remove(value)
        End Sub

        Public Function Contains(ByVal value As SqlWhereBuilderOperator) As Boolean
            Return List.Contains(value)
        End Function

        Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
            ' The comparison is against the exact type named by the string, so an instance of a
            ' subclass is refused. A Nothing value raises NullReferenceException from GetType
            ' instead of ArgumentException.
            If value.GetType() IsNot Type.GetType("MimeVex.Web.UI.SqlWhereBuilderOperator") Then
                Throw New ArgumentException("value must be of type SqlWhereBuilderOperator.", "value")
            End If
        End Sub

        Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
            If value.GetType() IsNot Type.GetType("MimeVex.Web.UI.SqlWhereBuilderOperator") Then
                Throw New ArgumentException("value must be of type SqlWhereBuilderOperator.", "value")
            End If
        End Sub

        Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
            If newValue.GetType() IsNot Type.GetType("MimeVex.Web.UI.SqlWhereBuilderOperator") Then
                Throw New ArgumentException("newValue must be of type SqlWhereBuilderOperator.", "newValue")
            End If
        End Sub

        ''' <summary>
        ''' The inherited list calls this ahead of the insert, set and remove hooks, so every item
        ''' passes two checks.
        ''' </summary>
        Protected Overrides Sub OnValidate(ByVal value As Object)
            If value.GetType() IsNot Type.GetType("MimeVex.Web.UI.SqlWhereBuilderOperator") Then
                Throw New ArgumentException("value must be of type SqlWhereBuilderOperator.")
            End If
        End Sub

    End Class

End Namespace

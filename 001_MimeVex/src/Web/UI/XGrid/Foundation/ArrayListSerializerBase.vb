' Keeps a list of strings in step with one named attribute of a Serializer, which stores it as a
' single "|"-separated text. The constructors read the attribute's current text and parse it with
' FromString. Add, Clear and item assignment change the in-memory ArrayList and then push the
' change back to the serializer, passing this object under the same name. ArrayListSerializer adds
' the reverse conversion, joining the items with "|" in ToString, so the round trip depends on
' FromString and ToString agreeing on how empty text is read.
Namespace Web.UI.XGrid.Foundation
    ''' <summary>
    ''' 用于序列化ArrayList数据的基类
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class ArrayListSerializerBase
        Implements IList, ICollection, IEnumerable
        ''' <summary>
        ''' Serializer that owns the stored attribute; every write-back goes to it.
        ''' </summary>
        Protected ao As Serializer

        Protected attName As String

        ''' <summary>
        ''' This initializer is replaced in the constructor by whatever FromString returns.
        ''' </summary>
        Protected list As New ArrayList

        Public Sub New(ByVal Serializer As Serializer, ByVal AttributeName As String)
            ' Looks up the attribute's current text and delegates to the three-argument
            ' constructor.
            Me.New(Serializer, AttributeName, Serializer.GetAttribute(AttributeName))
        End Sub

        Public Sub New(ByVal Serializer As Serializer, ByVal AttributeName As String, ByVal value As String)
            ao = Serializer
            attName = AttributeName
            ' The text given here is parsed as is; it is not re-read from the serializer.
            list = FromString(value)
        End Sub

        Public Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
            Dim i As Integer = list.Add(value)
            ' Writes the whole list back after each add, so the serializer's copy follows the
            ' in-memory list.
            ao.SetAttribute(attName, Me)
            Return i
        End Function

        Public Sub Clear() Implements System.Collections.IList.Clear
            list.Clear()
            ' The attribute is removed rather than stored because an empty list would join to "",
            ' and FromString reads "" back as one empty item, not as no items.
            ao.RemoveAttribute(attName)
        End Sub

        Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
            Return list.Contains(value)
        End Function

        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            list.CopyTo(array, index)
        End Sub

        Public Overridable Function FromString(val As String) As ArrayList
            ' A missing attribute (Nothing) yields an empty list.
            If val Is Nothing Then
                Return New ArrayList
            End If
            ' Empty text means one empty item, mirroring ArrayListSerializer.ToString, which
            ' writes a single empty item as "".
            If "" = val Then
                Dim al As New ArrayList
                al.Add("")
                Return al
            End If
            ' Nothing is escaped: "a|b" gives two items, and "a||" gives "a", "" and "".
            Dim ars As String() = val.Split("|"c)
            Return New ArrayList(ars)
        End Function


        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return list.GetEnumerator
        End Function

        Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
            Return list.IndexOf(value)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
            list.Insert(index, value)
        End Sub

        Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
            list.Remove(value)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
            list.RemoveAt(index)
        End Sub

        Public Overridable Function ToArray() As Object()
            ' With Count 0 this declares st(-1), a zero-length array, which the Else branch
            ' returns.
            Dim st(Count - 1) As String
            If Count > 0 Then
                ' Copies the items into a String array; a non-string item makes the ArrayList
                ' conversion throw InvalidCastException.
                Return CType(list.ToArray(GetType(String)), String())
            Else
                Return st
            End If
        End Function

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return list.Count
            End Get
        End Property

        Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
            Get
                Return list.IsFixedSize
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
            Get
                Return list.IsReadOnly
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return list.IsSynchronized
            End Get
        End Property

        Private Property IList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
            Get
                Return list.Item(index)
            End Get
            Set(ByVal value As Object)
                list.Item(index) = value
                ' Indexed writes through IList also push the list back to the serializer.
                ao.SetAttribute(attName, Me)
            End Set
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return list.SyncRoot
            End Get
        End Property
    End Class

    Public Class ArrayListSerializer
        Inherits ArrayListSerializerBase
        Public Sub New(ByVal Serializer As Serializer, ByVal AttributeName As String)
            MyBase.New(Serializer, AttributeName, Serializer.GetAttribute(AttributeName))
        End Sub

        Public Sub New(ByVal Serializer As Serializer, ByVal AttributeName As String, ByVal value As String)
            MyBase.New(Serializer, AttributeName, value)
        End Sub

        ''' <summary>
        ''' 将ArrayList转换为字符串格式化，
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            ' Delegates to the shared overload with this instance's list, so items "a" and "b"
            ' give "a|b".
            Return ToString(list)
        End Function
        ''' <summary>
        ''' A single empty item is written as "", which FromString reads back as one empty item. Items must
        ''' not contain "|", because nothing is escaped and reading back would split them.
        ''' </summary>
        Public Shared Overloads Function ToString(ByVal al As ArrayList) As String
            If al.Count = 1 AndAlso CType(al(0), String) = "" Then
                Return ""
            Else
                Dim ars() As String = CType(al.ToArray(GetType(String)), String())
                ' An empty list also gives "" here, the same text as a single empty item.
                Return String.Join("|", ars)
            End If
        End Function

        ''' <summary>
        ''' 覆盖默认实现，以便知道属性更改时更新XGrid.state则。由此得到序列化状态
        ''' </summary>
        ''' <param name="index"></param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public Overloads Property Item(ByVal index As Integer) As Object
            Get
                Return list.Item(index)
            End Get
            Set(ByVal value As Object)
                list.Item(index) = value
                ' Same write-back as the IList indexer, for callers using the default property.
                ao.SetAttribute(attName, Me)
            End Set
        End Property
    End Class
End Namespace

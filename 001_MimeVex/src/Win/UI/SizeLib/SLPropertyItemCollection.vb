' Holds the SLPropertyItem entries of one SLControl. Every item added or assigned through the
' CollectionBase list receives the collection's Parent control and has its non-blank Property
' string checked. It then raises CollectionChanged for listeners.
Imports System.ComponentModel

Namespace Win.UI.SizeLib
    ''' <summary>
    ''' 一个<see cref="SLPropertyItem"/>的集合
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class SLPropertyItemCollection
        Inherits CollectionBase

        ''' <summary>
        ''' 获取此集合的父控件
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> _
        Friend Parent As SLControl

        ''' <summary>
        ''' 添加一个属性项目
        ''' </summary>
        ''' <param name="propertyItem"></param>
        ''' <remarks></remarks>
        Public Sub Add(ByVal propertyItem As SLPropertyItem)
            ' Going through List rather than InnerList makes CollectionBase run OnInsertComplete,
            ' which sets Parent, validates and raises the event.
            Me.List.Add(propertyItem)
        End Sub

        ''' <summary>
        ''' Hidden from the property grid; raised for both inserts and replacements.
        ''' </summary>
        <Browsable(False)> _
        Public Event CollectionChanged As CollectionChangeEventHandler

        Protected Overridable Sub OnCollectionChanged(ByVal e As System.ComponentModel.CollectionChangeEventArgs)
            RaiseEvent CollectionChanged(Me, e)
        End Sub

        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
            Dim p As SLPropertyItem = CType(value, SLPropertyItem)
            ' Parent is handed down before validation runs, so the item already points at the
            ' owning control when it is checked.
            p.Parent = Me.Parent

            ' Blank or whitespace-only Property strings skip the check. If the check fails,
            ' CollectionBase removes the just-inserted item again before the exception reaches the
            ' caller.
            If p.Property.Trim() <> String.Empty AndAlso Not p.CheckPropertyValid(p.Property) Then
                Throw New ArgumentException("The provided property string is invalid, it can be either a mistake in the string or the type of the property might be incorrect!")
            End If
            MyBase.OnInsertComplete(index, value)
            ' Raised only after validation passes, so listeners never see a rejected item.
            Me.OnCollectionChanged(New System.ComponentModel.CollectionChangeEventArgs(System.ComponentModel.CollectionChangeAction.Add, value))
        End Sub

        Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
            Dim p As SLPropertyItem = CType(newValue, SLPropertyItem)
            p.Parent = Me.Parent
            ' On failure here, CollectionBase puts oldValue back at index before rethrowing.
            If p.Property.Trim() <> String.Empty AndAlso Not p.CheckPropertyValid(p.Property) Then
                Throw New ArgumentException("The provided property string is invalid, it can be either a mistake in the string or the type of the property might be incorrect!")
            End If

            MyBase.OnSetComplete(index, oldValue, newValue)
            Me.OnCollectionChanged(New System.ComponentModel.CollectionChangeEventArgs(System.ComponentModel.CollectionChangeAction.Add, newValue))
        End Sub


        ''' <summary>
        ''' 移除一个属性项目
        ''' </summary>
        ''' <param name="propertyItem"></param>
        ''' <remarks></remarks>
        Public Sub Remove(ByVal propertyItem As SLPropertyItem)
            ' Removing through List runs CollectionBase's validation, which rejects Nothing.
            Me.List.Remove(propertyItem)
        End Sub


        Private ReadOnly Property IsFixedSize() As Boolean

            Get
                Return False
            End Get

        End Property


        Private ReadOnly Property IsSynchronized() As Boolean

            Get
                Return False
            End Get

        End Property


        ''' <summary>
        ''' 根据索引获取控件对象
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property Item(ByVal index As Integer) As SLPropertyItem
            Get
                ' Read-only here; replacing an item goes through the IList indexer, which reaches
                ' OnSetComplete.
                Return CType(Me.List(index), SLPropertyItem)
            End Get
        End Property


        ''' <summary>
        ''' 获取同步对象
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private ReadOnly Property SyncRoot() As Object

            Get
                Return Me
            End Get

        End Property
    End Class

End Namespace

Imports System.Collections

Namespace Web.UI
    ''' <summary>
    ''' Item accepts either an integer position or a GridItem as its key.
    ''' </summary>
    Public Class GridItemCollection
        Inherits CollectionBase

#Region "Public Methods"
        ''' <summary>
        ''' Adds a GridItem to the collection.
        ''' </summary>
        ''' <param name="obj">An instance of <see cref="GridItem"/>.</param>
        Public Function Add(ByVal obj As GridItem) As Integer
            Return MyBase.List.Add(obj)
        End Function

        ''' <summary>
        ''' Inserts a GridItem into the collection. 
        ''' </summary>
        ''' <param name="index">Index where GridItem will be inserted.</param>
        ''' <param name="obj">GridItem to be inserted.</param>
        Public Sub Insert(ByVal index As Integer, ByVal obj As GridItem)
            MyBase.List.Insert(index, obj)
        End Sub

        ''' <summary>
        ''' Removes a GridItem from the collection.
        ''' </summary>
        ''' <param name="obj">GridItem to be removed.</param>
        Public Sub Remove(ByVal obj As GridItem)
            MyBase.List.Remove(obj)
        End Sub

        ''' <summary>
        ''' Checks whether a GridItem is in the collection.
        ''' </summary>
        ''' <param name="obj">GridItem to be checked.</param>
        Public Function Contains(ByVal obj As GridItem) As Boolean
            Return MyBase.List.Contains(obj)
        End Function

        ''' <summary>
        ''' Copies the collection into an array of GridItems. 
        ''' </summary>
        ''' <param name="array">Array to copy to.</param>
        ''' <param name="index">Starting index.</param>
        Public Sub CopyTo(ByVal array As GridItem(), ByVal index As Integer)
            MyBase.List.CopyTo(array, index)
        End Sub

        ''' <summary>
        ''' Find the index of a instance with a certain property value. 
        ''' </summary>
        ''' <param name="sName">Name of the property.</param>
        ''' <param name="oValue">Expected property value.</param>
        ''' <returns>Index of the instance.</returns>
        Public Function IndexOf(ByVal sName As String, ByVal oValue As Object) As Integer
            Dim i As Integer
            Dim oItemValue As Object
            For i = 0 To MyBase.List.Count - 1
                oItemValue = CType(List(i), GridItem)(sName)
                ' A string key is compared with the text of the item value, so "5" matches an item
                ' holding the integer 5. Other keys use Object.Equals, so Nothing matches an item
                ' whose value is Nothing. The first match wins; -1 means no match.
                If TypeOf oValue Is String AndAlso oItemValue IsNot Nothing AndAlso CStr(oValue) = oItemValue.ToString() Then
                    Return i
                ElseIf Object.Equals(oItemValue, oValue) Then
                    Return i
                End If
            Next

            Return -1
        End Function

        Public Function IndexOf(ByVal obj As Object) As Integer
            ' An integer is returned as it is, without checking its range. A negative position
            ' makes the getter return Nothing. A position at or past Count throws when the list is
            ' read.
            If TypeOf obj Is Integer Then Return DirectCast(obj, Integer)

            ' Nothing gives -1. Any type other than Integer or GridItem throws ArgumentException.
            If obj Is Nothing Then Return -1

            If TypeOf obj Is GridItem Then
                Dim i As Integer
                For i = 0 To MyBase.List.Count - 1
                    ' Object.Equals is used, so a GridItem that overrides Equals can match a
                    ' different instance.
                    If Object.Equals(MyBase.List(i), obj) Then
                        Return i
                    End If
                Next

                Return -1
            End If
            Throw New ArgumentException("Only a GridItem or an integer is permitted for the indexer.")
        End Function

        ''' <summary>
        ''' Gets or set the GridItem in the collection with a certain key.
        ''' </summary>
        ''' <param name="obj">Key of the GridItem.</param>
        ''' <returns>An instance of <see cref="GridItem"/> or Nothing if it does not exist.</returns>
        Default Public Property Item(ByVal obj As Object) As GridItem
            Get
                Dim index As Integer = IndexOf(obj)
                If index >= 0 Then
                    Return CType(List(index), GridItem)
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As GridItem)
                ' A key that is not found appends value. This includes a GridItem not in the list
                ' and a negative integer. An integer at or past Count throws instead.
                Dim index As Integer = IndexOf(obj)
                If index >= 0 Then
                    List(index) = value
                Else
                    Add(value)
                End If
            End Set
        End Property

        Public Sub Sort(ByVal oColumn As GridColumn, ByVal bDesc As Boolean)
            ' An empty collection, or no column, leaves the order unchanged.
            If Me.Count <= 0 Then
                Exit Sub
            End If

            If oColumn Is Nothing Then
                Exit Sub
            End If

            Dim oSortComparer As New GridItemSortComparer
            oSortComparer.Column = oColumn
            oSortComparer.Descending = bDesc

            ' Sorting InnerList does not run the CollectionBase change hooks. ArrayList.Sort is
            ' not stable, so rows with equal values may change their relative order.
            InnerList.Sort(oSortComparer)
        End Sub

#End Region

    End Class

End Namespace

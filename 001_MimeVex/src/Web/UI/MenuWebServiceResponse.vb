' Builds menu responses for a web service: menu items are collected, then exposed as nested
' ArrayLists of key/value pairs in place of the item collection.
Namespace Web.UI
    Public Class BaseNavigatorWebServiceResponse
        Public CustomParameter As String

        ' this hack is needed because MenuItemCollection cant't be serialized via WebService
        Protected Function NodesToArray(ByVal arNodes As NavigationNodeCollection) As ArrayList
            Dim res As ArrayList = New ArrayList()
            For i As Integer = 0 To arNodes.Count - 1
                Dim props As ArrayList = New ArrayList()
                ' Each node becomes one ArrayList of two-element {key, value} arrays taken from
                ' its Properties.
                For Each key As String In arNodes(i).Properties.Keys
                    props.Add( _
                        New Object() {key, arNodes(i).Properties(key)} _
                    )
                Next

                ' Children are converted recursively and appended as one extra pair named Nodes,
                ' only when the node has any.
                If arNodes(i).nodes IsNot Nothing AndAlso arNodes(i).nodes.Count > 0 Then
                    props.Add(New Object() {"Nodes", NodesToArray(arNodes(i).nodes)})
                End If

                res.Add(props)
            Next

            Return res
        End Function
    End Class

    Public Class MenuWebServiceResponse
        Inherits BaseNavigatorWebServiceResponse

        Private _items As MenuItemCollection

        Public ReadOnly Property Items() As ArrayList
            Get
                ' Converted afresh on every read, so items added through AddItem appear in the
                ' next read.
                Return NodesToArray(_items)
            End Get
        End Property


        ' Do not delete - needed
        Public Sub New()
            _items = New MenuItemCollection(Nothing, Nothing)
        End Sub

        Public Sub AddItem(ByVal oItem As MenuItem)
            _items.Add(oItem)
        End Sub
    End Class
End Namespace

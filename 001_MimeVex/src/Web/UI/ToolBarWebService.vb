' Defines the request and response shapes for a toolbar web service; the response gathers
' ToolBarItem objects and flattens them into nested ArrayLists of plain key/value pairs.
Imports System.Web
Imports System.ComponentModel
Imports System.Web.UI
Namespace Web.UI
    Public Class ToolBarWebServiceRequest
        Public CustomParameter As String
    End Class
    Public Class ToolBarWebServiceResponse
        Private _items As New ToolBarItemCollection(Nothing)
        Public ReadOnly Property Items() As ArrayList
            Get
                Return NodesToArray(_items)
            End Get
        End Property
        Public Sub AddItem(ByVal oItem As ToolBarItem)
            _items.Add(oItem)
        End Sub
        ''' <summary>
        ''' Rebuilt on every read of Items: each item becomes a list of two-element arrays, e.g. an
        ''' item whose Properties hold Text=Save yields {{"Text","Save"}}.
        ''' </summary>
        Protected Function NodesToArray(ByVal arItems As ToolBarItemCollection) As ArrayList
            Dim arRet As New ArrayList
            For index As Integer = 0 To arItems.Count - 1
                Dim arItem As New ArrayList
                Dim oItem As ToolBarItem = arItems(index)
                For Each key As String In oItem.Properties.Keys
                    arItem.Add(New Object() {key, oItem.Properties(key)})
                Next
                arRet.Add(arItem)
            Next
            Return arRet
        End Function
    End Class

End Namespace

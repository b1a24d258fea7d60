Imports System.ComponentModel
Imports MimeVex.Web.UI

Namespace Web.UI
    ''' <summary>
    ''' Provides data for web service.
    ''' </summary>
    Public Class TreeViewWebServiceRequest
        ''' <summary>
        ''' The node.
        ''' </summary>
        Public Node As TreeViewNode

        ''' <summary>
        ''' Custom parameter data passed to server side from client side.
        ''' </summary>
        Public CustomParameter As String

        Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Provides data for web service.
    ''' </summary>
    Partial Public Class TreeViewWebServiceResponse
        Inherits BaseNavigatorWebServiceResponse

        ''' <summary>
        ''' Created once for each response, so every AddNode call adds to this same collection.
        ''' </summary>
        Private _nodes As New TreeViewNodeCollection(Nothing, Nothing)

        ''' <summary>
        ''' Collection of nodes.
        ''' </summary>
        Public ReadOnly Property Nodes() As ArrayList
            Get
                ' Each read calls NodesToArray on the current contents, so nodes added after an
                ' earlier read show up on the next read.
                Return NodesToArray(_nodes)
            End Get
        End Property

        ''' <summary>
        ''' Adds a node object into return data. 
        ''' </summary>
        ''' <param name="oNode">The node object.</param>
        Public Sub AddNode(ByVal oNode As TreeViewNode)
            ' Nodes are kept in the order they are added.
            _nodes.Add(oNode)
        End Sub

        Sub New()
        End Sub
    End Class
End Namespace

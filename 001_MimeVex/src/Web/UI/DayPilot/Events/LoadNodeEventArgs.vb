' Carries the details of a row being loaded: the constructor takes the row index from the "index"
' entry of the request parameters and keeps the raw data as well.
Namespace Web.UI.DayPilot.Events
    Public Class LoadNodeEventArgs
        Inherits DayPilotEventArgs

#Region "Properties"
        Friend _index As Integer
        ''' <summary>
        ''' The index of the row.
        ''' </summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return Me._index
            End Get
        End Property

        ''' <summary>
        ''' The constructor never sets this, so Resource returns Nothing until code in the same
        ''' assembly assigns it.
        ''' </summary>
        Friend _resource As Resource
        ''' <summary>
        ''' Returns the resource item being loaded.
        ''' </summary>
        Public ReadOnly Property Resource() As Resource
            Get
                Return Me._resource
            End Get
        End Property

#End Region

#Region "Constructors"

        Friend Sub New(ByVal parameters As Json.JsonData, ByVal data As Json.JsonData)
            Me.data = data
            Me._index = CType(parameters("index"), Integer)
        End Sub

#End Region

    End Class
End Namespace

Imports System.ComponentModel

Namespace Web.UI.XGrid.Components.Grid

    ''' <summary>
    ''' Provides data binding for two-way data scrolling for the Grid.
    ''' </summary>
    Public Class DataEventArgs
        Inherits System.EventArgs
        ''' <summary>
        ''' Holds Nothing or a value that passed the setter's check.
        ''' </summary>
        Private data As Object
        Private _numRowsRequested As Integer
        Private _startingRecordIndex As Integer

        ''' <summary>
        ''' Creates a new instance of the DataEventArgs class. Creates a new instance of the DataEventArgs class.
        ''' </summary>
        ''' <param name="startingRecordIndex">The start position in the data source for the new data page. The start position in the data source for the new data page.</param>
        ''' <param name="numRowsRequested">The number of records requested.</param>
        Public Sub New(ByVal startingRecordIndex As Integer, ByVal numRowsRequested As Integer)
            Me._startingRecordIndex = startingRecordIndex
            Me._numRowsRequested = numRowsRequested
        End Sub

        ''' <summary>
        ''' Gets or sets the data source that will be used to populate the datagrid.
        ''' </summary>
        Public Property DataSource() As Object
            Get
                Return data
            End Get
            Set(ByVal value As Object)
                ' Nothing is allowed, which clears the source. Any other value must implement
                ' IListSource or IEnumerable. A String passes because it implements IEnumerable.
                If Not value Is Nothing AndAlso _
                       Not TypeOf (value) Is IListSource AndAlso _
                       (Not TypeOf (value) Is System.Collections.IEnumerable) Then
                    ' The throw comes before the assignment, so a rejected value leaves the
                    ' previous data source in place.
                    Throw New ArgumentException("An invalid data source is being used for NextPage. " & _
                        "A valid data source must implement either IListSource or IEnumerable. ")
                End If
                data = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the number of records to update to a Grid.
        ''' </summary>
        Public Property NumRowsRequested() As Integer
            Get
                Return _numRowsRequested
            End Get
            Set(ByVal value As Integer)
                _numRowsRequested = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the start position in the data source for the new data page.
        ''' </summary>
        Public Property StartingRecordIndex() As Integer
            Get
                Return _startingRecordIndex
            End Get
            Set(ByVal value As Integer)
                _startingRecordIndex = value
            End Set
        End Property
    End Class
End Namespace

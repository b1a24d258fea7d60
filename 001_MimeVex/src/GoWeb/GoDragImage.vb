#Region " Imports "

Imports System.Drawing

#End Region ' Imports

Namespace GoWeb

    ''' <summary>
    ''' An image which draws a Go image to drag onto the view.
    ''' </summary>
    <Serializable()> _
    Friend Class GoDragImage
        Inherits GoImage

        ''' <summary>
        ''' The distance from the image's top-left corner to where it was grabbed.
        ''' </summary>
        Private myOffset As SizeF

        ''' <summary>
        ''' Take position and add the Offset
        ''' </summary>
        ''' <remarks>
        ''' Return a PointF describing where GoObject is to position itself
        ''' relative to the origin of its parent.
        ''' </remarks>
        Public Overrides Property Location() As PointF
            Get
                ' Location is the grab point, not the corner. With Left 100 and an offset width of
                ' 5, Location.X is 105.
                Return New PointF(Me.Left + Me.Offset.Width, Me.Top + Me.Offset.Height)
            End Get
            Set(ByVal value As PointF)
                ' Subtracts the offset so setting Location round-trips. Setting X 105 with an
                ' offset width of 5 puts the corner at 100.
                Me.Position = New PointF(value.X - Me.Offset.Width, value.Y - Me.Offset.Height)
            End Set
        End Property

        ''' <summary>
        ''' The offset from the click location
        ''' </summary>
        Public Property Offset() As SizeF
            Get
                Return Me.myOffset
            End Get
            Set(ByVal value As SizeF)
                Me.myOffset = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace

Imports System
Imports System.Drawing

Namespace Common.ExcelLite
    
    ' <summary>
    '   Represents a Picture in an ExcelWorkSheet.
    ' </summary>
    Public Class ExcelPicture
        
        Private _boundingRectangle As Rectangle
        Private _image As Image
        
        ''' <summary>
        ''' This is the position in the parent collection. Delete passes only this number, so the
        ''' collection must keep it current when pictures are removed.
        ''' </summary>
        Private _index As Integer
        Private parent As ExcelPictureCollection
        
        ' <summary>
        '   Initializes a new instance of the ExcelPicture class.
        ' </summary>
        Friend Sub New (ByVal parent As ExcelPictureCollection, ByVal index As Integer, ByVal image As Image, ByVal boundingRectangle As Rectangle)
            Me.parent = parent
            Me._index = index
            Me._image = image
            Me._boundingRectangle = boundingRectangle
            
        End Sub
        
        ' <summary>
        '   Removes this picture from its parent ExcelWorkSheet.
        ' </summary>
        Public Sub Delete 
            ' Removal is by index alone. A stale index after earlier removals would delete a
            ' different entry of the parent.
            Me.parent.DeleteInternal(Me._index)
            
        End Sub
        
        ' <summary>
        '   Gets the position on the worksheet at which this image is anchored.
        ' </summary>
        Public ReadOnly Property BoundingRectangle As Rectangle
            Get
                Return Me._boundingRectangle
                
            End Get
        End Property
        
        ' <summary>
        '   Gets the image contents of this picture.
        ' </summary>
        Public ReadOnly Property Image As Image
            Get
                Return Me._image
                
            End Get
        End Property
        
        ' <summary>
        '   Gets or sets the index of this picture in its parent collection.
        ' </summary>
        Friend Property Index As Integer
            Get
                Return Me._index
                
            End Get
            Set (ByVal value As Integer)
                ' Friend setter, so the collection can renumber its pictures after a removal.
                Me._index = value
                
            End Set
        End Property
        
    End Class
    
End Namespace

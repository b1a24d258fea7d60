Namespace Web.UI.Barcodes
    ''' <summary>
    ''' Font measures in world units: the family's design-unit metrics times the world height of
    ''' one design unit.
    ''' </summary>
    Friend Class FontMetric
        Public CellAscent As Single
        Public CellDescent As Single
        Public tmHeight As Single
        Public InternalLeading As Single

        Public Sub New(ByVal cellAscent As Integer, ByVal cellDescent As Integer, ByVal emHeight As Integer, ByVal lineSpacing As Integer, ByVal heightToWorld As Single)
            Me.CellAscent = cellAscent * heightToWorld
            Me.CellDescent = cellDescent * heightToWorld
            Me.tmHeight = (cellAscent + cellDescent) * heightToWorld
            Me.InternalLeading = (cellAscent + cellDescent - emHeight) * heightToWorld
        End Sub
    End Class
End Namespace

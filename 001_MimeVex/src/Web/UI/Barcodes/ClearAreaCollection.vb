Namespace Web.UI.Barcodes
    ''' <summary>
    ''' The clear areas (margins), in modules, of the current symbol. It reads the owner's symbol
    ''' at each call, so it follows barcode type changes.
    ''' </summary>
    <CLSCompliant(False)>
    Public Class ClearAreaCollection
        Private _owner As Barcode

        Friend Sub New(ByVal owner As Barcode)
            _owner = owner
        End Sub

        Default Public Property Item(ByVal area As BarcodeClearArea) As Integer
            Get
                Return _owner._symbol.GetMargin(area)
            End Get
            Set(ByVal value As Integer)
                _owner._symbol.SetMargin(area, value)
                _owner.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property
    End Class
End Namespace

Namespace Web.UI.Barcodes
    ''' <summary>
    ''' The widths, in modules, of the bar (or space) types of the current symbol. It reads the
    ''' owner's symbol at each call, so it follows barcode type changes.
    ''' </summary>
    <CLSCompliant(False)>
    Public Class StripeTypeWidthCollection
        Private _owner As Barcode
        Private _isBar As Boolean

        Friend Sub New(ByVal owner As Barcode, ByVal isBar As Boolean)
            _owner = owner
            _isBar = isBar
        End Sub

        Default Public Property Item(ByVal index As Integer) As Integer
            Get
                Dim exts As Integer() = New Integer(4) {}
                If _isBar Then
                    _owner._symbol.GetBarExts(exts, 5)
                Else
                    _owner._symbol.GetSpaceExts(exts, 5)
                End If
                Return exts(index)
            End Get
            Set(ByVal value As Integer)
                If _isBar Then
                    _owner._symbol.SetBarExt(index, value)
                Else
                    _owner._symbol.SetSpaceExt(index, value)
                End If
                _owner.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                If _isBar Then
                    Return _owner._symbol._spec.bdBarExtNum
                End If
                Return _owner._symbol._spec.bdSpaceExtNum
            End Get
        End Property
    End Class
End Namespace

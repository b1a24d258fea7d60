' Walks the shared Barcode._barcodeTypeObjects array by index, starting before the first element
' as IEnumerator requires.
Namespace Web.UI.Barcodes
    Public Class BarcodeTypeEnumerator
        Implements IEnumerator

        Private _current As Integer

        Friend Sub New()
            _current = -1
        End Sub

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' The index keeps rising past the end, so later calls also return False until Reset.
            _current += 1
            If _current >= Barcode._barcodeTypeObjects.Length Then
                Return False
            End If
            Return True
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _current = -1
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                ' Throws before the first MoveNext and after the last element.
                If _current < 0 OrElse _current >= Barcode._barcodeTypeObjects.Length Then
                    Throw New InvalidOperationException()
                End If
                Return Barcode._barcodeTypeObjects(_current)
            End Get
        End Property
    End Class
End Namespace

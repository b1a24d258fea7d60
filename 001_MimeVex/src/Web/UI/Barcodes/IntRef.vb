' Wraps one public mutable Integer in a class so several holders share the same value.
Namespace Web.UI.Barcodes
Friend Class IntRef
    Public value As Integer
End Class
End Namespace

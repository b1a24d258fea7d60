Namespace Web.UI.Barcodes
    Friend Class Code128B
        Inherits EAN128

        Public Sub New()
            ' Subset index 1 picks table B, whose start entry is value 104; the rest of the spec
            ' matches the other Code 128 types.
            InitSpec(BarcodeType.CODE128B, "Code-128 B", False)
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            Return EAN128.s_C128CharDef(1, aaABC, text, ind)
        End Function

        Public Overrides Function CalcCheckChar(ByVal text As Char(), ByVal cc As Integer) As Char
            ' "AB" (values 33 and 34) gives (104 + 33 * 1 + 34 * 2) mod 103 = 205 mod 103 = 102,
            ' returned as &H80 Or 102.
            Return EAN128.s_C128CheckChar(1, False, text, cc)
        End Function
    End Class
End Namespace

Namespace Web.UI.Barcodes
    Friend Class EAN128C
        Inherits EAN128

        Public Sub New()
            InitSpec(BarcodeType.EAN128C, "EAN-128 C", True)
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            ' Digit pairs as in Code 128 C; ind -5 returns the FNC1 entry of table C.
            Return EAN128.s_C128CharDef(2, aaABC, text, ind)
        End Function

        Public Overrides Function CalcCheckChar(ByVal text As Char(), ByVal cc As Integer) As Char
            ' "12" gives (105 + 102 + 12 * 2) mod 103 = 231 mod 103 = 25, the second digit adding
            ' nothing.
            Return EAN128.s_C128CheckChar(2, True, text, cc)
        End Function
    End Class
End Namespace

' Sets up a barcode variant named "EAN-128 B" by filling inherited EAN128 fields in its
' constructor. It then hands per-character definitions and check-character calculation to shared
' EAN128 routines.
Namespace Web.UI.Barcodes
    Friend Class EAN128B
        Inherits EAN128

        Public Sub New()
            bdType = BarcodeType.EAN128B
            bdTypeName = "EAN-128 B"
            bdStyle = 45850UI
            bdLongBars = 0
            bdCharBitNum = 6
            bdCharNum = 103
            bdTextLen = 0
            bdCentralCharInd = 0
            bdBarExtNum = 4
            bdBarExt = New Byte() {1, 2, 3, 4}
            bdSpaceExtNum = 4
            bdSpaceExt = New Byte() {1, 2, 3, 4}
            bdInterCharExt = 0
            bdLeftMargin = 6
            bdTopMargin = 1
            bdRightMargin = 6
            bdBottomMargin = 1
            bdCentralMargin = 0
            ' Loads the three shared EAN128 character tables as one array. No selector array is
            ' set, so bdCharsetSel stays Nothing.
            bdCharset = New CharDef()() {EAN128._chardef_ean128_a, EAN128._chardef_ean128_b, EAN128._chardef_ean128_c}
            bdCharsetSel = Nothing
            bdStyle2 = 0UI
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            ' Ignores aCharsetSel and passes the fixed value 1 with the table array to the shared
            ' routine.
            Return EAN128.s_C128CharDef(1, aaABC, text, ind)
        End Function

        Public Overrides Function CalcCheckChar(ByVal text As Char(), ByVal cc As Integer) As Char
            ' Uses the same fixed 1 with True for the shared check-character routine.
            Return EAN128.s_C128CheckChar(1, True, text, cc)
        End Function
    End Class
End Namespace

Namespace Web.UI.Barcodes
    ''' <summary>
    ''' EAN-13: 12 digits and a check digit. The leading digit has no bars; it picks the A/B sets
    ''' of the left half.
    ''' </summary>
    Friend Class EAN13
        Inherits BarcodeSpec

        Public Sub New()
            MyBase.New()
            bdType = BarcodeType.EAN13
            bdTypeName = "EAN-13"
            bdStyle = &HB3EUI
            bdLongBars = 7
            ' Ten digit values of 7 bits each; a bar and space extent count of 1 allows the single
            ' width 1, unlike the widths 1 to 4 of Code 128.
            bdCharBitNum = 7
            bdCharNum = 10
            bdTextLen = 13
            bdCentralCharInd = 7
            bdBarExtNum = 1
            bdBarExt = New Byte() {1, 0, 0, 0}
            bdSpaceExtNum = 1
            bdSpaceExt = New Byte() {1, 0, 0, 0}
            bdInterCharExt = 0
            ' Clear areas in modules: 11 on the left, 7 on the right, 1 above and below.
            bdLeftMargin = 11
            bdTopMargin = 1
            bdRightMargin = 7
            bdBottomMargin = 1
            bdCentralMargin = 0
            ' Tables A, B and C fill slots 0 to 2, and _ean_sel picks among them by position and
            ' leading digit.
            bdCharset = New CharDef()() {EANUPC._chardef_eana, EANUPC._chardef_eanb, EANUPC._chardef_eanc}
            bdCharsetSel = EANUPC._ean_sel
            bdStyle2 = 0
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            ' Shared EAN/UPC helper, given this spec's tables and selector, so EAN13_2 and EAN13_5
            ' encode the 13-digit part the same way.
            Return EANUPC.s_CalcCharDef(aaABC, aCharsetSel, text, ind)
        End Function

        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            ' The same check helper serves EAN13_2 and EAN13_5.
            Return EANUPC.s_CalcCheckChar(acText, cc)
        End Function
    End Class
End Namespace

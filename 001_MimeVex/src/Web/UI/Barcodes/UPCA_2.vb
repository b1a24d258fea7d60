' Configures UPC-A with a two-digit add-on: the constructor sets the main symbol's layout and
' charsets plus a second charset group for the add-on, and the overrides hand the main digits and
' check character to UPCA and the add-on digits to EANUPC.
Namespace Web.UI.Barcodes
    Friend Class UPCA_2
        Inherits BarcodeSpec

        Public Sub New()
            bdType = BarcodeType.UPCA_2
            bdTypeName = "UPC-A + 2"
            bdStyle = 3902UI
            bdLongBars = 31
            bdCharBitNum = 7
            bdCharNum = 10
            bdTextLen = 12
            bdCentralCharInd = 6
            bdBarExtNum = 1
            bdBarExt = New Byte() {1, 0, 0, 0}
            bdSpaceExtNum = 1
            bdSpaceExt = New Byte() {1, 0, 0, 0}
            bdInterCharExt = 0
            bdLeftMargin = 9
            bdTopMargin = 1
            bdRightMargin = 5
            bdBottomMargin = 1
            bdCentralMargin = 9
            bdCharset = New CharDef()() {EANUPC._chardef_eana, EANUPC._chardef_eanb, EANUPC._chardef_eanc}
            bdCharsetSel = EANUPC._ean_sel
            bdStyle2 = 206UI
            ' The add-on carries 2 digits, next to the 12 of the main symbol set in bdTextLen.
            bdTextLen2 = 2
            ' The add-on uses two charsets, with Nothing filling the third position.
            bdCharset2 = New CharDef()() {EANUPC._chardef_add2a, EANUPC._chardef_add2b, Nothing}
            bdCharsetSel2 = EANUPC._add2_sel
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC()() As CharDef, ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef
            Return UPCA.s_CalcCharDef(aaABC, aCharsetSel, text, ind)
        End Function

        Public Overrides Function CalcCharDef2(ByVal aaABC()() As CharDef, ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef
            Return EANUPC.s_CalcAdd2CharDef(aaABC, aCharsetSel, text, ind)
        End Function

        ''' <summary>
        ''' The check character uses the same UPCA routine as the main digits.
        ''' </summary>
        Public Overrides Function CalcCheckChar(ByVal acText() As Char, ByVal cc As Integer) As Char
            Return UPCA.s_CalcCheckChar(acText, cc)
        End Function
	End Class
End Namespace

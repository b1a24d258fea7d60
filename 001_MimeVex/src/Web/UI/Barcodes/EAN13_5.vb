Namespace Web.UI.Barcodes
    ''' <summary>
    ''' EAN-13 + 5: the EAN13 symbol followed by a 5-digit add-on.
    ''' </summary>
    Friend Class EAN13_5
        Inherits BarcodeSpec

        Public Sub New()
            MyBase.New()
            bdType = BarcodeType.EAN13_5
            bdTypeName = "EAN-13 + 5"
            ' Differs from EAN13 in this style value and in the margins: right 5 instead of 7,
            ' central 9 instead of 0.
            bdStyle = 3902UI
            bdLongBars = 7
            bdCharBitNum = 7
            bdCharNum = 10
            bdTextLen = 13
            bdCentralCharInd = 7
            bdBarExtNum = 1
            bdBarExt = New Byte() {1, 0, 0, 0}
            bdSpaceExtNum = 1
            bdSpaceExt = New Byte() {1, 0, 0, 0}
            bdInterCharExt = 0
            bdLeftMargin = 11
            bdTopMargin = 1
            bdRightMargin = 5
            bdBottomMargin = 1
            bdCentralMargin = 9
            bdCharset = New CharDef()() {EANUPC._chardef_eana, EANUPC._chardef_eanb, EANUPC._chardef_eanc}
            bdCharsetSel = EANUPC._ean_sel
            bdStyle2 = 206UI
            ' Five add-on digits; the add-on tables are the ones EAN13_2 uses, and only the
            ' selector, _add5_sel, differs.
            bdTextLen2 = 5
            bdCharset2 = New CharDef()() {EANUPC._chardef_add2a, EANUPC._chardef_add2b, Nothing}
            bdCharsetSel2 = EANUPC._add5_sel
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            Return EANUPC.s_CalcCharDef(aaABC, aCharsetSel, text, ind)
        End Function

        Public Overrides Function CalcCharDef2(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            ' The 5-digit helper maps the add-on chars, with bdCharset2 and bdCharsetSel2 passed
            ' in.
            Return EANUPC.s_CalcAdd5CharDef(aaABC, aCharsetSel, text, ind)
        End Function

        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            ' Same check helper as EAN13 and EAN13_2.
            Return EANUPC.s_CalcCheckChar(acText, cc)
        End Function
    End Class
End Namespace

' Describes a UPC-A symbol with a five-digit add-on by filling the shared BarcodeSpec fields in
' its constructor. The main part reuses UPC-A's character and check-digit routines, while the
' add-on uses its own style, text length and character sets. These are the bd...2 fields, read
' through CalcCharDef2.
Imports MimeVex.Web.UI.UPCs

Namespace Web.UI.Barcodes

    Friend Class UPCA_5
        Inherits BarcodeSpec

        Public Sub New()
            ' The general description data.
            bdType = BarcodeType.UPCA_5
            bdTypeName = "UPC-A + 5"
            bdStyle = &HF3EUI
            bdLongBars = 31
            bdCharNum = 10
            bdCharBitNum = 7
            bdTextLen = 12
            bdCentralCharInd = 6
            ' The extension data.
            bdBarExtNum = 1
            bdBarExt = New Byte() {1, 0, 0, 0}
            bdSpaceExtNum = 1
            bdSpaceExt = New Byte() {1, 0, 0, 0}
            bdInterCharExt = 0

            ' The layout data.
            bdLeftMargin = 9
            bdTopMargin = 1
            bdRightMargin = 5
            bdBottomMargin = 1
            bdCentralMargin = 9
            ' The character sets.
            bdCharset = New CharDef()() {EANUPC._chardef_eana, EANUPC._chardef_eanb, EANUPC._chardef_eanc}
            bdCharsetSel = EANUPC._ean_sel

            ' ADD5 specifications.
            bdStyle2 = &HCEUI
            bdTextLen2 = 5
            ' The addon 5 digits symbol character sets.
            bdCharset2 = New CharDef()() {EANUPC._chardef_add2a, EANUPC._chardef_add2b, Nothing}
            bdCharsetSel2 = EANUPC._add5_sel
        End Sub

        ''' <summary>
        ''' The main symbol delegates to UPCA's shared routine, so its characters are chosen as in
        ''' plain UPC-A.
        ''' </summary>
        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            Return UPCA.s_CalcCharDef(aaABC, aCharsetSel, text, ind)
        End Function

        ''' <summary>
        ''' Add-on characters are resolved by the five-digit routine in EANUPC.
        ''' </summary>
        Public Overrides Function CalcCharDef2(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            Return EANUPC.s_CalcAdd5CharDef(aaABC, aCharsetSel, text, ind)
        End Function

        ''' <summary>
        ''' The check character comes from UPCA's routine, with cc passed through unchanged.
        ''' </summary>
        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Return UPCA.s_CalcCheckChar(acText, cc)
        End Function
    End Class
End Namespace

Namespace Web.UI.Barcodes
    ''' <summary>
    ''' UPC-E + 2: the UPCE symbol followed by a 2-digit add-on.
    ''' </summary>
    Friend Class UPCE_2
        Inherits BarcodeSpec

        ''' <summary>
        ''' Unlike EAN8_2, bdCentralCharInd is 0 here. The main symbol takes its two sets from UPCE
        ''' with the selector table _upce_sel, so a table rather than position picks each digit's
        ''' set.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            bdType = BarcodeType.UPCE_2
            bdTypeName = "UPC-E + 2"
            bdStyle = 3742UI
            bdLongBars = 3
            bdCharBitNum = 7
            bdCharNum = 10
            bdTextLen = 8
            bdCentralCharInd = 0
            bdBarExtNum = 1
            bdBarExt = New Byte() {1, 0, 0, 0}
            bdSpaceExtNum = 1
            bdSpaceExt = New Byte() {1, 0, 0, 0}
            bdInterCharExt = 0
            bdLeftMargin = 9
            bdTopMargin = 1
            bdRightMargin = 5
            bdBottomMargin = 1
            bdCentralMargin = 7
            bdCharset = New CharDef()() {UPCE._chardef_upcea, UPCE._chardef_upceb, Nothing}
            bdCharsetSel = UPCE._upce_sel
            ' The add-on settings are identical to EAN8_2's: length 2, the same two sets, and the
            ' _add2_sel selector.
            bdStyle2 = 206UI
            bdTextLen2 = 2
            bdCharset2 = New CharDef()() {EANUPC._chardef_add2a, EANUPC._chardef_add2b, Nothing}
            bdCharsetSel2 = EANUPC._add2_sel
        End Sub

        ''' <summary>
        ''' Main digits go through UPCE's encoder. Only the add-on path is shared with the EAN
        ''' types.
        ''' </summary>
        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            Return UPCE.s_CalcCharDef(aaABC, aCharsetSel, text, ind)
        End Function

        ''' <summary>
        ''' Add-on characters use the same two-digit helper as EAN8_2.
        ''' </summary>
        Public Overrides Function CalcCharDef2(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            Return EANUPC.s_CalcAdd2CharDef(aaABC, aCharsetSel, text, ind)
        End Function

        ''' <summary>
        ''' The check char comes from UPCE.s_CalcCheckChar, so a change to UPCE's rule reaches this
        ''' type too.
        ''' </summary>
        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Return UPCE.s_CalcCheckChar(acText, cc)
        End Function
    End Class
End Namespace

Namespace Web.UI.Barcodes
    ''' <summary>
    ''' EAN-8: 7 digits and a check digit, the left four from set A and the right four from set C.
    ''' </summary>
    Friend Class EAN8
        Inherits BarcodeSpec

        ''' <summary>
        ''' The main-symbol settings come first. bdStyle2 through bdCharsetSel2 are set to zero or
        ''' Nothing, so this type describes no second part.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            bdType = BarcodeType.EAN8
            bdTypeName = "EAN-8"
            bdStyle = &HB3EUI
            bdLongBars = 7
            bdCharBitNum = 7
            bdCharNum = 10
            bdTextLen = 8
            bdCentralCharInd = 4
            bdBarExtNum = 1
            bdBarExt = New Byte() {1, 0, 0, 0}
            bdSpaceExtNum = 1
            bdSpaceExt = New Byte() {1, 0, 0, 0}
            bdInterCharExt = 0
            bdLeftMargin = 7
            bdTopMargin = 1
            bdRightMargin = 7
            bdBottomMargin = 1
            bdCentralMargin = 0
            ' s_CalcCharDef reads slot 0 (set A) for text positions 0 to 3 and slot 2 (set C) for
            ' positions 4 and up.
            bdCharset = New CharDef()() {EANUPC._chardef_eana, EANUPC._chardef_eanb, EANUPC._chardef_eanc}
            ' No selector table is needed here: s_CalcCharDef ignores aCharsetSel, and the digit's
            ' position alone picks the set.
            bdCharsetSel = Nothing
            bdStyle2 = 0
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            Return s_CalcCharDef(aaABC, aCharsetSel, text, ind)
        End Function

        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Return s_CalcCheckChar(acText, cc)
        End Function

        Public Shared Function s_CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            ' Negative indexes ask for guard entries. -1, -2 and -3 map to entries 0, 1 and 2 of
            ' set A, so -2 reads aaABC(0)(1).
            If ind < 0 AndAlso ind >= -3 Then
                Return aaABC(0)(-ind - 1)
            End If
            ' Any other index outside the text gives Nothing. Callers must handle that rather than
            ' expect an entry.
            If ind < 0 OrElse ind >= text.Length Then Return Nothing
            ' Digits start at entry 5, and the entry is computed straight from the code point, so
            ' text must hold '0' to '9'. For example, '3' at index 5 gives &H33 - &H30 + 5 = 8,
            ' which is entry 8 of set C.
            Return aaABC(If(ind < 4, 0, 2))(AscW(text(ind)) - &H30 + 5)
        End Function

        ''' <summary>
        ''' Five leading zeros make the 7 digits an EAN-13 body with the same weights.
        ''' </summary>
        Public Shared Function s_CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            ' The data digits land in positions 5 to 11, so "1234567" becomes "000001234567".
            ' Min(7, cc) copies at most seven chars, so an eighth char in acText is ignored. Zeros
            ' stay where cc is below seven.
            Dim ach As Char() = "000000000000".ToCharArray()
            For i As Integer = 0 To Math.Min(7, cc) - 1
                ach(i + 5) = acText(i)
            Next
            Return EANUPC.s_CalcCheckChar(ach, 12)
        End Function
    End Class
End Namespace

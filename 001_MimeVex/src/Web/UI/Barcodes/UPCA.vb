' Describes UPC-A as a barcode spec whose layout, margins and EAN character sets are fixed in the
' constructor. Character encoding and check digits are not computed here. Both shared methods
' rebuild the digits as a 13-slot array with a leading "0" and hand it to the EAN routines in
' EANUPC, so a UPC-A symbol is encoded as an EAN-13 whose first digit is zero. The instance
' overrides only forward to these shared methods.
Namespace Web.UI.Barcodes
Friend Class UPCA
    Inherits BarcodeSpec

    Public Sub New()
        MyBase.New()
        bdType = BarcodeType.UPCA
        bdTypeName = "UPC-A"
        bdStyle = &HB3E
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
        bdRightMargin = 9
        bdBottomMargin = 1
        bdCentralMargin = 0
        bdCharset = New CharDef()() {EANUPC._chardef_eana, EANUPC._chardef_eanb, EANUPC._chardef_eanc}
        bdCharsetSel = EANUPC._ean_sel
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
        ' New Char(12) holds 13 elements; slots past the copied text stay Chr(0).
        Dim ach As Char() = New Char(12) {}
        ach(0) = "0"c
        Dim cch As Integer = Math.Min(12, text.Length)
        For i As Integer = 0 To cch - 1
            ach(i + 1) = text(i)
        Next
        If ind < 0 Then
            Return EANUPC.s_CalcCharDef(aaABC, aCharsetSel, ach, ind)
        End If
        ' Indexes shift by one to skip the added "0"; a negative ind passes through unchanged.
        Return EANUPC.s_CalcCharDef(aaABC, aCharsetSel, ach, ind + 1)
    End Function

    Public Shared Function s_CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
        Dim ach As Char() = New Char(12) {}
        ach(0) = "0"c
        cc = Math.Min(12, cc)
        For i As Integer = 0 To cc - 1
            ach(i + 1) = acText(i)
        Next
        ' With 11 input digits, ach is "0" plus those 11 and the count passed on is 12, so EANUPC
        ' sees a 12-digit EAN body.
        Return EANUPC.s_CalcCheckChar(ach, cc + 1)
    End Function
End Class
End Namespace

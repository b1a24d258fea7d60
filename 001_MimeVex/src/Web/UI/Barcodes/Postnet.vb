Namespace Web.UI.Barcodes
    ''' <summary>
    ''' POSTNET: each digit is five bars, two tall and three short, each followed by a space,
    ''' between a tall frame bar at each end; a mod 10 check digit ends the data. Width index 1
    ''' marks a tall bar; all bars have one width.
    ''' </summary>
    Friend Class Postnet
        Inherits BarcodeSpec

        ' Tall bars of digits 0 to 9, leftmost bar in bit 4.
        Private Shared ReadOnly _tall As Integer() = {&H18, &H3, &H5, &H6, &H9, &HA, &HC, &H11, &H12, &H14}

        Private Shared ReadOnly _chardef_postnet As CharDef() = MakeTable()

        Private Shared Function MakeTable() As CharDef()
            Dim t As CharDef() = New CharDef(14) {}
            ' Start: tall bar and space; stop: tall bar.
            t(0) = New CharDef(2, 12UI)
            t(1) = New CharDef()
            t(2) = New CharDef(1, 3UI)
            t(3) = New CharDef()
            t(4) = New CharDef()
            For d As Integer = 0 To 9
                Dim cd As New CharDef(&H30 + d, 0UI)
                For k As Integer = 0 To 4
                    cd._BCSETSTRIPE(9 - 2 * k, If(((_tall(d) >> (4 - k)) And 1) <> 0, 3UI, 1UI))
                Next
                t(5 + d) = cd
            Next
            Return t
        End Function

        Public Sub New()
            MyBase.New()
            bdType = BarcodeType.POSTNET
            bdTypeName = "POSTNET"
            bdStyle = BCS_1WIDTH2HEIGHTS Or BCS_CONTINUOUS Or BCS_STARTCHAR Or BCS_STOPCHAR Or BCS_CHECKCHAR
            bdLongBars = 0
            bdCharBitNum = 10
            bdCharNum = 10
            bdTextLen = 0
            bdCentralCharInd = 0
            bdBarExtNum = 1
            bdBarExt = New Byte() {1, 0, 0, 0}
            bdSpaceExtNum = 1
            bdSpaceExt = New Byte() {1, 0, 0, 0}
            bdInterCharExt = 0
            bdLeftMargin = 6
            bdTopMargin = 1
            bdRightMargin = 6
            bdBottomMargin = 1
            bdCentralMargin = 0
            bdCharset = New CharDef()() {_chardef_postnet, Nothing, Nothing}
            bdCharsetSel = Nothing
            bdStyle2 = 0
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            If ind = -1 OrElse ind = -3 Then Return aaABC(0)(-ind - 1)
            If ind < 0 OrElse ind >= text.Length Then Return Nothing
            If text(ind) < "0"c OrElse text(ind) > "9"c Then Return Nothing
            Return aaABC(0)(AscW(text(ind)) - &H30 + 5)
        End Function

        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Dim sum As Integer = 0
            For i As Integer = 0 To cc - 1
                sum += AscW(acText(i)) - &H30
            Next
            Return ChrW(&H30 + (10 - sum Mod 10) Mod 10)
        End Function
    End Class
End Namespace

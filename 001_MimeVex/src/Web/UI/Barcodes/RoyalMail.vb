Namespace Web.UI.Barcodes
    ''' <summary>
    ''' Royal Mail 4-state (RM4SCC): each char is four bars, each followed by a space. The char's
    ''' row in the 6x6 table gives the ascenders, its column the descenders. Width index 0 is a
    ''' tracker, 1 a tracker with descender, 2 with ascender, 3 a full bar. A check char made from
    ''' the row and column sums mod 6 ends the data.
    ''' </summary>
    Friend Class RoyalMail
        Inherits BarcodeSpec

        Private Const _chars As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        ' Bars (leftmost in bit 3) marked for row or column 1 to 6.
        Private Shared ReadOnly _marks As Integer() = {&H3, &H5, &H6, &H9, &HA, &HC}

        Private Shared ReadOnly _chardef_rm4scc As CharDef() = MakeTable()

        Private Shared Function MakeTable() As CharDef()
            Dim t As CharDef() = New CharDef(5 + 36 - 1) {}
            ' Start: ascender bar and space; stop: full bar.
            t(0) = New CharDef(&H80 Or 2, 40UI)
            t(1) = New CharDef()
            t(2) = New CharDef(&H80 Or 1, 7UI)
            t(3) = New CharDef()
            t(4) = New CharDef()
            For i As Integer = 0 To 35
                Dim cd As New CharDef(&H80 Or AscW(_chars(i)), 0UI)
                For k As Integer = 0 To 3
                    Dim wth As UInt32 = 0
                    If ((_marks(i \ 6) >> (3 - k)) And 1) <> 0 Then wth += 2UI
                    If ((_marks(i Mod 6) >> (3 - k)) And 1) <> 0 Then wth += 1UI
                    cd._BCSETSTRIPE(7 - 2 * k, (wth << 1) Or 1UI)
                Next
                t(5 + i) = cd
            Next
            Return t
        End Function

        Public Sub New()
            MyBase.New()
            bdType = BarcodeType.ROYALMAIL
            bdTypeName = "Royal Mail (RM4SCC)"
            bdStyle = BCS_1WIDTH2HEIGHTS Or BCS_CONTINUOUS Or BCS_STARTCHAR Or BCS_STOPCHAR Or BCS_CHECKCHAR
            bdLongBars = 0
            bdCharBitNum = 8
            bdCharNum = 36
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
            bdCharset = New CharDef()() {_chardef_rm4scc, Nothing, Nothing}
            bdCharsetSel = Nothing
            bdStyle2 = 0
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            If ind = -1 OrElse ind = -3 Then Return aaABC(0)(-ind - 1)
            If ind < 0 OrElse ind >= text.Length Then Return Nothing
            Dim i As Integer = _chars.IndexOf(Char.ToUpper(text(ind)))
            If i < 0 Then Return Nothing
            Return aaABC(0)(5 + i)
        End Function

        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Dim rows As Integer = 0
            Dim cols As Integer = 0
            For i As Integer = 0 To cc - 1
                Dim v As Integer = _chars.IndexOf(Char.ToUpper(acText(i)))
                rows += v \ 6 + 1
                cols += v Mod 6 + 1
            Next
            Dim r As Integer = rows Mod 6
            Dim c As Integer = cols Mod 6
            If r = 0 Then r = 6
            If c = 0 Then c = 6
            Return _chars((r - 1) * 6 + c - 1)
        End Function
    End Class
End Namespace

' Defines the Codabar symbology. The constructor fills the shared BarcodeSpec fields: 24
' characters of 7 elements each, bar and space extents of 1 and 3, an intercharacter extent of 2,
' and the margins. CalcCharDef maps each input character to an entry of the static table
' _chardef_codabar, whose patterns are packed by _BCMCAB.
Imports System
Namespace Web.UI.Barcodes
    Friend Class Codabar
        Inherits BarcodeSpec
        ''' <summary>
        ''' Puts bar bits 0 to 3 at bits 1, 5, 9 and 13 and space bits 0 to 2 at bits 3, 7 and 11,
        ''' and always sets bits 0 and 4 plus the BCS_3CHARSETS and BCS_2STARTCHARS flags; for
        ''' example _BCMCAB(1, 1) gives 2 + 1 + 8 + 16 = 27 plus those two flags.
        ''' </summary>
        Private Shared Function _BCMCAB(ByVal barBits As UInt32, ByVal spaceBits As UInt32) As UInt32
            Return _
 ((barBits And 1) << 1) Or 1 Or ((spaceBits And 1) << 3) Or ((barBits And 2) << 4) Or 16 Or _
 ((spaceBits And 2) << 6) Or ((barBits And 4) << 7) Or BCS_3CHARSETS Or ((spaceBits And 4) << 9) Or _
 ((barBits And 8) << 10) Or BCS_2STARTCHARS
        End Function
        Public Sub New()
            bdType = BarcodeType.CODABAR
            bdTypeName = "Codabar"
            bdStyle = 0
            bdLongBars = 0
            bdCharBitNum = 7
            bdCharNum = &H18
            bdTextLen = 0
            bdCentralCharInd = 0
            bdBarExtNum = 2
            bdBarExt = New Byte(3) {&H1, &H3, 0, 0}
            bdSpaceExtNum = 2
            bdSpaceExt = New Byte(3) {&H1, &H3, 0, 0}
            bdInterCharExt = 2
            bdLeftMargin = 10
            bdTopMargin = 1
            bdRightMargin = 10
            bdBottomMargin = 1
            bdCentralMargin = 0
            ' Three charset slots are made, but only slot 0 is filled, and CalcCharDef reads only
            ' that slot.
            ReDim bdCharset(2)
            bdCharset(0) = _chardef_codabar
            bdCharsetSel = Nothing
            bdStyle2 = 0
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing

        End Sub 'New
        Public Overrides Function CalcCharDef( _
            ByVal aaABC As CharDef()(), _
            ByVal aCharsetSel As Byte(), _
            ByVal text As Char(), _
            ByVal ind As Integer) As CharDef
            ' Positions outside the text yield Nothing, as do characters with no table entry.
            If ind < 0 OrElse ind >= text.Length Then
                Return Nothing
            End If
            Dim c As Char = text(ind)
            ' Digits sit at table indices 5 to 14, so "7" returns entry 12.
            If c >= "0"c AndAlso c <= "9"c Then
                Return aaABC(0)(AscW(c) - AscW("0"c) + 5)
            End If
            ' Upper-case A to D fold to lower case, and the alternate names T, N, * and E (in
            ' either case) fold to a to d, so "B" and "n" both return entry 16.
            If c >= "A"c AndAlso c <= "D"c Then
                c = Convert.ToChar(AscW(c) - AscW("A"c) + AscW("a"c))
            End If
            Select Case c
                Case "t"c, "T"c
                    c = "a"c
                Case "n"c, "N"c
                    c = "b"c
                Case "*"c
                    c = "c"c
                Case "e"c, "E"c
                    c = "d"c
            End Select
            If c >= "a"c AndAlso c <= "d"c Then
                Return aaABC(0)(AscW(c) - AscW("a"c) + 15)
            Else
                ' The punctuation entries - $ : / . + at indices 19 to 24 are found by comparing
                ' each stored character code with c.
                For ind2 As Integer = 19 To 24
                    If aaABC(0)(ind2)._BCGETCHARCODE() = c Then
                        Return aaABC(0)(ind2)
                    End If
                Next ind2
            End If
            Return Nothing
        End Function 'CalcCharDef
        ''' <summary>
        ''' Holds 29 entries: five empty slots at 0 to 4, then the digits, a to d, six punctuation
        ''' marks, and the t, n, * and e alternates.
        ''' </summary>
        Private Shared _chardef_codabar As CharDef() = New CharDef(28) _
        {New CharDef(ChrW(0), 0UI), _
        New CharDef(ChrW(0), 0UI), _
        New CharDef(ChrW(0), 0UI), _
        New CharDef(ChrW(0), 0UI), _
        New CharDef(ChrW(0), 0UI), _
        New CharDef("0"c, _
_BCMCAB(1, 1)), _
        New CharDef("1"c, _
_BCMCAB(2, 1)), _
        New CharDef("2"c, _
_BCMCAB(1, 2)), _
        New CharDef("3"c, _
_BCMCAB(8, 4)), _
        New CharDef("4"c, _
_BCMCAB(4, 1)), _
        New CharDef("5"c, _
_BCMCAB(8, 1)), _
        New CharDef("6"c, _
_BCMCAB(1, 4)), _
        New CharDef("7"c, _
_BCMCAB(2, 4)), _
        New CharDef("8"c, _
_BCMCAB(4, 4)), _
        New CharDef("9"c, _
_BCMCAB(8, 2)), _
        New CharDef("a"c, _
_BCMCAB(4, 3)), _
        New CharDef("b"c, _
_BCMCAB(1, 6)), _
        New CharDef("c"c, _
_BCMCAB(1, 3)), _
        New CharDef("d"c, _
_BCMCAB(2, 3)), _
        New CharDef("-"c, _
_BCMCAB(2, 2)), _
        New CharDef("$"c, _
_BCMCAB(4, 2)), _
        New CharDef(":"c, _
_BCMCAB(11, 0)), _
        New CharDef("/"c, _
_BCMCAB(13, 0)), _
        New CharDef("."c, _
_BCMCAB(14, 0)), _
        New CharDef("+"c, _
_BCMCAB(7, 0)), _
        New CharDef("t"c, _
_BCMCAB(4, 3)), _
        New CharDef("n"c, _
_BCMCAB(1, 6)), _
        New CharDef("*"c, _
_BCMCAB(1, 3)), _
        New CharDef("e"c, _
_BCMCAB(2, 3))}
    End Class 'Codabar 
End Namespace

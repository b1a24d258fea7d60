Option Explicit On

Namespace Web.UI.Barcodes
    ''' <summary>
    ''' Code 39: entries 0 to 4 are start and stop entries, 5 to 14 are digits, 15 to 40 are letters
    ''' a to z, and 41 to 48 are symbols found by search.
    ''' </summary>
    Friend Class Code39
        Inherits BarcodeSpec

        ''' <summary>
        ''' Entries 0 and 2 use the same pattern as '*' at entry 48.
        ''' </summary>
        Protected Shared ReadOnly _chardef_3of9() As CharDef = {
            New CharDef(9, _BCM39(6, 8)), New CharDef(0, &H0), New CharDef(9, _BCM39(6, 8)), New CharDef(0, &H0),
            New CharDef(0, &H0), New CharDef("0"c, _BCM39(6, 4)), New CharDef("1"c, _BCM39(17, 4)),
            New CharDef("2"c, _BCM39(9, 4)), New CharDef("3"c, _BCM39(24, 4)), New CharDef("4"c, _BCM39(5, 4)),
            New CharDef("5"c, _BCM39(20, 4)), New CharDef("6"c, _BCM39(12, 4)), New CharDef("7"c, _BCM39(3, 4)),
            New CharDef("8"c, _BCM39(18, 4)), New CharDef("9"c, _BCM39(10, 4)), New CharDef("a"c, _BCM39(17, 2)),
            New CharDef("b"c, _BCM39(9, 2)), New CharDef("c"c, _BCM39(24, 2)), New CharDef("d"c, _BCM39(5, 2)),
            New CharDef("e"c, _BCM39(20, 2)), New CharDef("f"c, _BCM39(12, 2)), New CharDef("g"c, _BCM39(3, 2)),
            New CharDef("h"c, _BCM39(18, 2)), New CharDef("i"c, _BCM39(10, 2)), New CharDef("j"c, _BCM39(6, 2)),
            New CharDef("k"c, _BCM39(17, 1)), New CharDef("l"c, _BCM39(9, 1)), New CharDef("m"c, _BCM39(24, 1)),
            New CharDef("n"c, _BCM39(5, 1)), New CharDef("o"c, _BCM39(20, 1)), New CharDef("p"c, _BCM39(12, 1)),
            New CharDef("q"c, _BCM39(3, 1)), New CharDef("r"c, _BCM39(18, 1)), New CharDef("s"c, _BCM39(10, 1)),
            New CharDef("t"c, _BCM39(6, 1)), New CharDef("u"c, _BCM39(17, 8)), New CharDef("v"c, _BCM39(9, 8)),
            New CharDef("w"c, _BCM39(24, 8)), New CharDef("x"c, _BCM39(5, 8)), New CharDef("y"c, _BCM39(20, 8)),
            New CharDef("z"c, _BCM39(12, 8)), New CharDef("-"c, _BCM39(3, 8)), New CharDef("."c, _BCM39(18, 8)),
            New CharDef(" "c, _BCM39(10, 8)), New CharDef("$"c, _BCM39(0, 14)), New CharDef("/"c, _BCM39(0, 13)),
            New CharDef("+"c, _BCM39(0, 11)), New CharDef("%"c, _BCM39(0, 7)), New CharDef("*"c, _BCM39(6, 8))}


        '
        '	This function is just a way to compact the data bars of code39
        '   and code 93 barcode patterns in a printable form.
        '   It becomes impossible to debug above this function, so be certain
        '   before putting it as a macro.
        '   For the code39 below the comment (num) is the width, while the
        '   character is specified with c. For each num/c one have to put the 9
        '   bars in the order spaces first from narrow to wide, then bars from
        '   narrow to wide.

        '   background colored lines should ONLY be on the end of the bar by
        '   using the bit value 'BCS_2STARTCHARS' and 'BCS_3CHARSETS'
        '
        Private Shared Function _BCM39(ByVal a As UInt32, ByVal b As UInt32) As UInt32
            ' The five low bits of a go to bits 1, 5, 9, 13 and 17, and the four low bits of b go
            ' to bits 3, 7, 11 and 15. Bits 0, 4 and 16 and both BCS flags are always set. For
            ' example, (6, 8) sets 32, 512 and 32768 from the arguments.
            Return CUInt((a And 1) << 1 Or 1 Or (b And 1) << 3 Or (a And 2) << 4 Or 16 Or (b And 2) << 6 Or (a And 4) << 7 Or BCS_3CHARSETS Or _
                                               (b And 4) << 9 Or (a And 8) << 10 Or BCS_2STARTCHARS Or (b And 8) << 12 Or (a And 16) << 13 Or 65536)
        End Function

        Public Sub New()
            MyBase.New()
            bdType = BarcodeType.CODE39
            bdTypeName = "Code 39"

            bdStyle = &H18
            bdLongBars = 0
            bdCharBitNum = 9
            ' 43 data characters: 10 digits, 26 letters and 7 symbols. '*' is not counted.
            bdCharNum = 43

            bdCharset = New CharDef()() {_chardef_3of9, Nothing, Nothing}
            bdCharsetSel = Nothing

            bdTextLen = 0
            bdCentralCharInd = 0
            bdBarExtNum = 2
            ' Bars and spaces each use two extents, 1 and 3.
            bdBarExt = New Byte() {1, 3, 0, 0}
            bdSpaceExtNum = 2
            bdSpaceExt = New Byte() {1, 3, 0, 0}
            bdInterCharExt = 2
            bdLeftMargin = 10
            bdTopMargin = 1
            bdRightMargin = 10
            bdBottomMargin = 1
            bdCentralMargin = 0

            bdStyle2 = 0
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC()() As CharDef, ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef
            Dim iChar As Char
            If ind < text.Length Then
                ' Only -1 and -3 give start or stop entries (0 and 2). -2 returns Nothing.
                If ind < 0 AndAlso ind <> -1 AndAlso ind <> -3 Then
                    Return Nothing
                ElseIf ind < 0 Then
                    ind = -ind - 1

                    Return aaABC(0)(ind)
                Else
                    iChar = text(ind)

                    If iChar >= "0"c AndAlso iChar <= "9"c Then
                        Return aaABC(0)(AscW(iChar) - AscW("0"c) + 5)
                    ElseIf iChar >= "A"c AndAlso iChar <= "Z"c Then
                        ' Upper-case letters are folded to lower case, so 'A' and 'a' give the
                        ' same pattern.
                        iChar = Convert.ToChar(AscW(iChar) - AscW("A"c) + AscW("a"c))
                    End If

                    If iChar >= "a"c AndAlso iChar <= "z"c Then
                        ' For example, 'c' maps to entry 17.
                        Return aaABC(0)(AscW(iChar) - AscW("a"c) + 15)
                    End If

                    ' Symbols are matched on their stored character. Anything not found, or an
                    ' index past the end, returns Nothing.
                    Dim k As Int32 = 41
                    While k < 49
                        If aaABC(0)(k)._BCGETCHARCODE() = iChar Then
                            Return aaABC(0)(k)
                        End If
                        k += 1
                    End While
                End If
            End If

            Return Nothing
        End Function
    End Class
End Namespace

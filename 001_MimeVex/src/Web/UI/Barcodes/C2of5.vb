Option Explicit On

Imports System.Drawing.Drawing2D

Namespace Web.UI.Barcodes
    Friend Class C2of5
        Inherits BarcodeSpec

        ''' <summary>
        ''' Entries 0 and 2 are the start and stop patterns, and 5 to 14 are the digits. Only digits
        ''' can be encoded.
        ''' </summary>
        Private Shared ReadOnly _chardef_2of5() As CharDef = {
            New CharDef(5, &H331), New CharDef(0, &H0), New CharDef(5, &H313), New CharDef(0, &H0), New CharDef(0, &H0),
            New CharDef("0"c, _BCM25(6)), New CharDef("1"c, _BCM25(17)), New CharDef("2"c, _BCM25(9)),
            New CharDef("3"c, _BCM25(24)), New CharDef("4"c, _BCM25(5)), New CharDef("5"c, _BCM25(20)),
            New CharDef("6"c, _BCM25(12)), New CharDef("7"c, _BCM25(3)), New CharDef("8"c, _BCM25(18)),
            New CharDef("9"c, _BCM25(10))}

        '
        '	This function is just a way to compact the data of C2of5,
        '   and code 93 barcode patterns in a printable form.
        '   It becomes impossible to debug above this function, so be certain
        '   before putting it as a macro.
        '   For the code39 below the comment (num) is the width, while the
        '   character is specified with char. For each num there should be
        '   5 each, then empty char, and then 5 each without the space character
        '   first the spaces (usually narrow).
        '
        Private Shared Function _BCM25(ByVal ch As UInt32) As UInt32
            ' This is the same packing as _BCM39 without the second argument: the five low bits of
            ' ch go to bits 1, 5, 9, 13 and 17. For example, 6 sets 32 and 512.
            Return CUInt((ch And 1) << 1 Or 1 Or (ch And 2) << 4 Or 16 Or (ch And 4) << 7 Or BCS_3CHARSETS Or (ch _
                                                                                            And 8) << 10 Or BCS_2STARTCHARS Or (ch And 16) << 13 Or 65536)
        End Function

        Public Sub New()
            MyBase.New()
            bdType = BarcodeType.C2OF5
            bdTypeName = "2 of 5"

            bdStyle = &H18
            bdLongBars = 0
            bdCharBitNum = 9
            bdCharNum = 10

            bdCharset = New CharDef()() {_chardef_2of5, Nothing, Nothing}
            bdCharsetSel = Nothing

            bdTextLen = 0
            bdCentralCharInd = 0
            bdBarExtNum = 2
            bdBarExt = New Byte() {1, 3, 0, 0}
            ' Bars use two extents but spaces only one.
            bdSpaceExtNum = 1
            bdSpaceExt = New Byte() {1, 0, 0, 0}
            bdInterCharExt = 1
            bdLeftMargin = 6
            bdTopMargin = 1
            bdRightMargin = 6
            bdBottomMargin = 1
            bdCentralMargin = 0

            bdStyle2 = 0
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC()() As CharDef, ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef
            ' Unlike Code 39, -2 is accepted here and returns entry 1, which is defined as
            ' CharDef(0, &H0).
            If ind < 0 AndAlso ind >= -3 Then
                ind = -ind - 1

                Return aaABC(0)(ind)
            End If

            If ind < text.Length Then
                Dim iChar As Char = text(ind)

                ' A non-digit or an index past the end of the text returns Nothing.
                If iChar >= "0"c AndAlso iChar <= "9"c Then
                    Return aaABC(0)(AscW(iChar) - AscW("0"c) + 5)
                End If
            End If

            Return Nothing
        End Function
    End Class
End Namespace

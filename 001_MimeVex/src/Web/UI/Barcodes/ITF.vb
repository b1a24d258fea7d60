' Describes the Interleaved 2 of 5 barcode for the BarcodeSpec base. The constructor fills the
' inherited settings and one character table, and _BCMITF builds each digit's pattern word for
' that table. CalcCharDef maps a position in the text, or a negative index for the table's first
' entries, to a table entry.
Namespace Web.UI.Barcodes
Friend Class ITF : Inherits BarcodeSpec
    #Region "Barcoder classes"

    ''' <summary>
    ''' Digits '0'–'9' sit at indexes 5–14, right after five leading entries; CalcCharDef relies on
    ''' that offset.
    ''' </summary>
    Private Shared ReadOnly _chardef_itf As CharDef() = {
        New CharDef(4, 68UI), New CharDef(0, &H0UI),
        New CharDef(3, 49UI), New CharDef(0, &H0UI),
        New CharDef(0, &H0UI), New CharDef("0"c, _BCMITF(6UI)),
        New CharDef("1"c, _BCMITF(17UI)), New CharDef("2"c, _BCMITF(9UI)),
        New CharDef("3"c, _BCMITF(24UI)), New CharDef("4"c, _BCMITF(5UI)),
        New CharDef("5"c, _BCMITF(20UI)), New CharDef("6"c, _BCMITF(12UI)),
        New CharDef("7"c, _BCMITF(3UI)), New CharDef("8"c, _BCMITF(18UI)),
        New CharDef("9"c, _BCMITF(10UI))
    }

    #End Region

    Public Sub New()
        bdType = BarcodeType.INTERLEAVED2OF5
        bdTypeName = "Interleaved 2 of 5"
        bdStyle = &H1BUI
        bdLongBars = 0
        bdCharBitNum = 5
        bdCharNum = 10
        bdTextLen = 0
        bdCentralCharInd = 0
        bdBarExtNum = 2
        bdBarExt = New Byte(3) {1, 3, 0, 0}
        bdSpaceExtNum = 2
        bdSpaceExt = New Byte(3) {1, 3, 0, 0}
        bdInterCharExt = 0
        bdLeftMargin = 10
        bdTopMargin = 1
        bdRightMargin = 10
        bdBottomMargin = 1
        bdCentralMargin = 0
        ' Only the first of the three character-table slots is filled, and CalcCharDef reads only
        ' aaABC(0).
        bdCharset = New CharDef()() {_chardef_itf, Nothing, Nothing}
        bdCharsetSel = Nothing
        bdStyle2 = &H0UI
        bdTextLen2 = 0
        bdCharset2 = Nothing
        bdCharsetSel2 = Nothing
    End Sub

    ''' <summary>
    ''' Spreads the five low bits of pattern over the odd bit positions 1, 3, 5, 7 and 9, and always
    ''' sets bits 0, 2, 4 and 6 plus BCS_3CHARSETS. For pattern 1 the set bits are 1, 2, 4, 16 and
    ''' 64, which is 87, combined with BCS_3CHARSETS.
    ''' </summary>
    Private Shared Function _BCMITF(ByVal pattern As UInteger) As UInteger
        Dim p As UInteger
        p = ((pattern And 1UI) << 1) Or 1UI                 ' N1: 0 or 1
        p = p Or ((pattern And 2UI) << 2) Or 4UI            ' N2: 0 or 2
        p = p Or ((pattern And 4UI) << 3) Or 16UI           ' N3: 0 or 4
        p = p Or ((pattern And 8UI) << 4) Or 64UI           ' N4: 0 or 8
        p = p Or ((pattern And &H10UI) << 5) Or
                  BarcodeSpec.BCS_3CHARSETS                 ' N5: 0 or 16
        Return p
    End Function

    Public Overrides Function CalcCharDef(
                                aaABC As CharDef()(),
                                aCharsetSel As Byte(),
                                text As Char(),
                                ind As Integer
                  ) As CharDef

        ' Indexes -1, -2 and -3 select table entries 0, 1 and 2.
        If ind < 0 AndAlso ind >= -3 Then
            ind = -ind - 1
            Return aaABC(0)(ind)
        Else
            If ind < text.Length Then
                Dim ch As Char = text(ind)
                ' A digit maps to its table entry by offset: '7' gives 55 - 48 + 5 = 12. Any other
                ' character, or an index past the end of the text, returns Nothing.
                If (ch >= "0"c) AndAlso (ch <= "9"c) Then
                    Return aaABC(0)(AscW(ch) - AscW("0"c) + 5)
                End If
            End If
        End If
        Return Nothing
    End Function
End Class
End Namespace

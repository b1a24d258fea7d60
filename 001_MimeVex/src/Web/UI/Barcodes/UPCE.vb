' Encodes UPC-E barcodes by describing a bar pattern for each text position. The constructor
' registers two digit tables, A and B, plus a parity selector. For positions 1 to 6, s_CalcCharDef
' takes the selector entry for the check digit and uses one bit of it to pick table A or B.
' Negative indices return guard patterns instead. The check digit is text(7) when the text has
' eight characters; otherwise s_CalcCheckChar expands the first seven characters into an 11-digit
' UPC-A body and returns UPCA's check character for it.
Option Explicit On

Namespace Web.UI.Barcodes
    Friend Class UPCE
        Inherits BarcodeSpec

        ''' <summary>
        ''' Table A holds five guard or empty slots at indices 0 to 4, then digits 0 to 9 at indices
        ''' 5 to 14, which is the layout s_CalcCharDef indexes into.
        ''' </summary>
        Public Shared ReadOnly _chardef_upcea() As CharDef = {
            New CharDef(3, &H11),
            New CharDef(0, &H0),
            New CharDef(6, &H111),
            New CharDef(0, &H0),
            New CharDef(0, &H0),
            New CharDef("0"c, 81),
            New CharDef("1"c, 321),
            New CharDef("2"c, 261),
            New CharDef("3"c, 1361),
            New CharDef("4"c, 1029),
            New CharDef("5"c, 1281),
            New CharDef("6"c, 1109),
            New CharDef("7"c, 1349),
            New CharDef("8"c, 1301),
            New CharDef("9"c, 69)}

        ''' <summary>
        ''' Table B keeps the same index layout as table A, so one computed index works in either
        ''' table.
        ''' </summary>
        Public Shared ReadOnly _chardef_upceb() As CharDef = {
            New CharDef(3, &H11),
            New CharDef(0, &H0),
            New CharDef(6, &H111),
            New CharDef(0, &H0),
            New CharDef(0, &H0),
            New CharDef("0"c, 1045),
            New CharDef("1"c, 1285),
            New CharDef("2"c, 325),
            New CharDef("3"c, 1025),
            New CharDef("4"c, 337),
            New CharDef("5"c, 1345),
            New CharDef("6"c, 17),
            New CharDef("7"c, 257),
            New CharDef("8"c, 65),
            New CharDef("9"c, 277)}

        ''' <summary>
        ''' Indexed by check digit; bit (6 - ind) of the chosen entry decides whether position ind
        ''' uses table B.
        ''' </summary>
        Public Shared ReadOnly _upce_sel() As Byte = {56, 52, 50, 49, 44, 38, 35, 42, 41, 37}

        Public Sub New()
            MyBase.New()

            bdType = BarcodeType.UPCE
            bdTypeName = "UPC" & "-" & "E"

            bdStyle = 2718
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
            bdRightMargin = 7
            bdBottomMargin = 1
            bdCentralMargin = 0

            ' Only slots 0 and 1 are read, because s_CalcCharDef indexes aaABC with 0 or 1.
            bdCharset = New CharDef()() {_chardef_upcea, _chardef_upceb, Nothing}
            bdCharsetSel = _upce_sel

            '
            ' The extended code
            '
            bdStyle2 = 0
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        Public Overrides Function CalcCharDef(ByVal aaABC()() As CharDef, ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef
            Return s_CalcCharDef(aaABC, aCharsetSel, text, ind)
        End Function
        Public Overrides Function CalcCheckChar(ByVal acText() As Char, ByVal cc As Integer) As Char
            Return s_CalcCheckChar(acText, cc)
        End Function
        Public Shared Function s_CalcCharDef(ByVal aaABC()() As CharDef, ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef
            Dim cSeq As Char
            Dim bInv As Integer
            Dim bInd As Integer

            ' Positions 0 and 7 return Nothing, so this method gives them no bar pattern.
            If ind = 0 OrElse ind = 7 Then
                Return Nothing
            ElseIf ind < 0 AndAlso ind >= -3 Then
                ind = -ind - 1

                Return aaABC(0)(ind)
            End If

            ' With fewer than eight characters the check digit is computed instead; it must be a
            ' digit 0 to 9 because it indexes the ten-entry selector.
            If text.Length < 8 Then
                cSeq = s_CalcCheckChar(text, text.Length)
            Else
                cSeq = text(7)
            End If

            Dim seq As Integer = aCharsetSel(Asc(cSeq) - Asc("0"))

            ' For ind = 1 the mask is 1 << 5 = 32, and for ind = 6 it is 1 << 0 = 1; a set bit
            ' selects table B.
            If (seq And (1 << ((6 - ind) And &H1F))) <> 0 Then
                bInv = 1
            Else
                bInv = 0
            End If

            ' Digits skip the five leading slots, so '3' gives 3 + 5 = 8.
            bInd = AscW(text(ind)) - AscW("0"c) + 5

            Return aaABC(bInv)(bInd)
        End Function

        '
        '  Calculates the check character for the barcode
        '  This function calculates a UPC-A code from the UPC-E one and calculates
        '  the corresponding check character.
        '
        Public Shared Function s_CalcCheckChar(ByVal acText() As Char, ByVal cc As Integer) As Char
            ' the UPC-A totally sized string
            Dim acUPC As Char() = New Char(10) {}
            Dim i As Integer
            ' New Char(10) holds 11 elements, indices 0 to 10. All start as '0', so unfilled
            ' places stay zero, and a seventh character outside '0' to '9' leaves the whole body
            ' as zeros.
            For i = 0 To 11 - 1
                acUPC(i) = "0"c
            Next

            ' The text must have at least seven characters.
            Dim si As Char = acText(6) ' the select index for the coded digit (copy it, can change)
            Select Case (si)
                Case "0"c, "1"c, "2"c
                    ' d3d2d1GGGd6d5d4
                    For i = 0 To 3 - 1
                        acUPC(i) = acText(i)
                    Next

                    ' Example: text 0123452 expands to 01220000345, with the selector digit at
                    ' place 3.
                    acUPC(3) = si
                    For i = 0 To 3 - 1
                        acUPC(i + 8) = acText(i + 3)
                    Next

                    Exit Select

                Case "3"c
                    ' d3d2d1d4GGGGGd5d6
                    For i = 0 To 4 - 1
                        acUPC(i) = acText(i)
                    Next

                    For i = 0 To 2 - 1
                        acUPC(i + 9) = acText(i + 4)
                    Next

                    Exit Select

                Case "4"c
                    ' d3d2d1d4d5GGGGGGGGGGd6
                    For i = 0 To 5 - 1
                        acUPC(i) = acText(i)
                    Next

                    ' Example: text 0123454 expands to 01234000005.
                    acUPC(10) = acText(5)
                    Exit Select

                ' d3d2d1d4d5d6GGGGGGGGGGsi
                Case "5"c, "6"c, "7"c, "8"c, "9"c
                    For i = 0 To 6 - 1
                        acUPC(i) = acText(i)
                    Next

                    acUPC(10) = si
                    Exit Select
            End Select

            ' The result is the check character UPCA computes for the 11-digit body.
            Return UPCA.s_CalcCheckChar(acUPC, 11)
        End Function
    End Class
End Namespace

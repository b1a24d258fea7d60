' Describes the MSI/Plessey barcode. The constructor fills the inherited layout fields, and the
' shared table maps start, stop and the digits 0 to 9 to packed bar patterns. CalcCharDef looks
' entries up in that table by position. ValidateData accepts digits only and appends one or two
' check characters depending on style bits. The check-digit helpers all build on MsiCheckCharSum,
' and the second-check helpers recompute the first check themselves, so they need only the
' original digits and their count.
Namespace Web.UI.Barcodes

    Friend Class MSI
        Inherits BarcodeSpec
        Public Sub New()
            bdType = BarcodeType.MSIPLESSEY
            bdTypeName = name
            ' 26 is BCS_CONTINUOUS + BCS_STARTCHAR + BCS_STOPCHAR (2 + 8 + 16). No check-character
            ' bit is set, so ValidateData appends check characters only if bdStyle is changed
            ' later.
            bdStyle = 26UI
            bdLongBars = 0
            bdCharBitNum = 8
            bdCharNum = 10 'from 0 to 9
            bdTextLen = 0
            bdCentralCharInd = 0
            bdBarExtNum = 2
            bdBarExt = New Byte() {1, 3, 0, 0}
            bdSpaceExtNum = 2
            bdSpaceExt = New Byte() {1, 3, 0, 0}
            bdInterCharExt = 0
            bdLeftMargin = 9
            bdTopMargin = 1
            bdRightMargin = 9
            bdBottomMargin = 1
            bdCentralMargin = 0
            ' Only the first character set is filled, and CalcCharDef reads only aaABC(0).
            bdCharset = New CharDef()() {_chardef_msi, Nothing, Nothing}
            bdCharsetSel = Nothing
            bdStyle2 = 0UI
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        ''' <summary>
        ''' Turns one data bit into a 4-bit nibble: 0 becomes 6 (0110) and any nonzero value becomes
        ''' 12 (1100).
        ''' </summary>
        Private Shared Function _PLESSEY_BIT(ByVal x As UInt32) As UInt32
            If x = 0UI Then
                Return 6UI
            End If
            Return 12UI
        End Function

        ''' <summary>
        ''' Packs four bits into 16 bits with a in the highest nibble, so each digit's table entry
        ''' is its binary value, most significant bit first; for example 5 = 0101 gives nibbles 6,
        ''' 12, 6, 12, that is &amp;H6C6C.
        ''' </summary>
        Private Shared Function _PLESSEYCODE(ByVal a As UInt32, ByVal b As UInt32, ByVal c As UInt32, ByVal d As UInt32) As UInt32
            Return _PLESSEY_BIT(d) Or (_PLESSEY_BIT(c) << 4) Or (_PLESSEY_BIT(b) << 8) Or (_PLESSEY_BIT(a) << 12)
        End Function

        Private Shared Function _PLESSEYCODE_1(ByVal d As UInt32) As UInt32
            Return _PLESSEY_BIT(d)
        End Function

        Private Shared Function _PLESSEYCODE_2(ByVal c As UInt32, ByVal d As UInt32) As UInt32 'not used
            Return _PLESSEY_BIT(d) Or (_PLESSEY_BIT(c) << 4)
        End Function

        ''' <summary>
        ''' The index layout is fixed: 0 start, 1 left guard, 2 stop, 3 right guard, 4 unused, and 5
        ''' to 14 the digits 0 to 9. CalcCharDef's offset of 5 and its negative indexes depend on
        ''' it.
        ''' </summary>
        Protected Shared ReadOnly _chardef_msi As CharDef() = {
            New CharDef(ChrW(2), _PLESSEYCODE_1(1UI)),
            New CharDef(), 'Left Guard - External Defined
            New CharDef(ChrW(3), (_PLESSEY_BIT(0UI) << 2) Or 1UI),
            New CharDef(), 'Right Guard - External Defined
            New CharDef(), 'unused
            New CharDef("0"c, _PLESSEYCODE(0UI, 0UI, 0UI, 0UI)),
            New CharDef("1"c, _PLESSEYCODE(0UI, 0UI, 0UI, 1UI)),
            New CharDef("2"c, _PLESSEYCODE(0UI, 0UI, 1UI, 0UI)),
            New CharDef("3"c, _PLESSEYCODE(0UI, 0UI, 1UI, 1UI)),
            New CharDef("4"c, _PLESSEYCODE(0UI, 1UI, 0UI, 0UI)),
            New CharDef("5"c, _PLESSEYCODE(0UI, 1UI, 0UI, 1UI)),
            New CharDef("6"c, _PLESSEYCODE(0UI, 1UI, 1UI, 0UI)),
            New CharDef("7"c, _PLESSEYCODE(0UI, 1UI, 1UI, 1UI)),
            New CharDef("8"c, _PLESSEYCODE(1UI, 0UI, 0UI, 0UI)),
            New CharDef("9"c, _PLESSEYCODE(1UI, 0UI, 0UI, 1UI))
        }

        Public Shared ReadOnly name As String = "MSI/Plessey"

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            ' Negative indexes select the frame characters: -1 gives entry 0, -2 entry 1 and -3
            ' entry 2. Indexes below -3 or past the text, and any other non-digit character,
            ' return Nothing.
            If ind >= -3 AndAlso ind < text.Length Then
                If ind < 0 AndAlso ind >= -3 Then
                    ind = -ind - 1
                    Return aaABC(0)(ind)
                Else
                    Dim c As Char = text(ind)
                    ' A character with bit &H80 set is taken as a raw digit value: the mask 65407
                    ' clears that bit, so ChrW(&H83) selects entry 8, the digit 3.
                    If (AscW(c) And 128) <> 0 Then
                        c = ChrW(AscW(c) And 65407)
                        Return aaABC(0)(AscW(c) + 5)
                    End If
                    If c >= "0"c AndAlso c <= "9"c Then
                        Return aaABC(0)(AscW(c) - AscW("0"c) + 5)
                    End If
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the digit that brings the sum up to a multiple of 10; a sum of 16 gives 4, and a
        ''' sum of 20 gives 0.
        ''' </summary>
        Friend Shared Function MsiCheckCharModulo10(ByVal lpstrText As Char(), ByVal cc As Integer) As Char
            Dim ls As Integer = 0
            Dim chk As Integer = 0
            ls = MsiCheckCharSum(lpstrText, cc)
            chk = ls Mod 10
            If chk = 0 Then
                chk = 0
            Else
                chk = 10 - chk
            End If
            Return ChrW(AscW("0"c) + chk)
        End Function

        ''' <summary>
        ''' Recomputes the first modulo-10 check digit, appends it to a copy of the cc data digits
        ''' and returns the modulo-10 check of those cc + 1 digits.
        ''' </summary>
        Friend Shared Function MsiCheckCharModulo1010Second(ByVal lpstrText As Char(), ByVal cc As Integer) As Char
            Dim ls As Integer = 0
            Dim i As Integer = 0
            Dim buf = New Char(cc) {}
            For i = 0 To (cc) - 1
                buf(i) = lpstrText(i)
            Next i

            buf(i) = MsiCheckCharModulo10(lpstrText, cc)
            ls = MsiCheckCharSum(buf, i + 1)
            Dim chk As Integer = ls Mod 10
            If chk = 0 Then
                chk = 0
            Else
                chk = 10 - chk
            End If
            Return ChrW(AscW("0"c) + chk)
        End Function

        ''' <summary>
        ''' Weights the digits 2, 3, ..., 7, 2, ... from the right. For "1234": 4·2 + 3·3 + 2·4 +
        ''' 1·5 = 30, 30 mod 11 = 8, so the check is 3. A result of 10 comes back as the character
        ''' after '9', which callers test for and write as the two digits "10".
        ''' </summary>
        Friend Shared Function MsiCheckCharModulo11(ByVal lpstrText As Char(), ByVal cc As Integer) As Char
            Dim ls As Integer = 0
            Dim chk As Integer = 0
            Dim wght As Integer = 2
            Dim i As Integer = cc - 1

            While i >= 0
                ls += wght * (AscW(lpstrText(i)) - AscW("0"c))
                If wght = 7 Then
                    wght = 2
                Else
                    wght += 1
                End If
                i -= 1
            End While

            chk = ls Mod 11
            If chk = 0 Then
                chk = 0
            Else
                chk = 11 - chk
            End If
            Return ChrW(AscW("0"c) + chk)
        End Function

        ''' <summary>
        ''' Appends the modulo-11 check to a copy of the digits (as "1", "0" when it is ten), then
        ''' returns the modulo-10 check of that longer sequence.
        ''' </summary>
        Friend Shared Function MsiCheckCharModulo1110Second(ByVal lpstrText As Char(), ByVal cc As Integer) As Char
            Dim i As Integer = cc
            Dim ls As Integer = 0
            Dim checkchar As Char = MsiCheckCharModulo11(lpstrText, cc) ' /* 11th check char */
            If checkchar > "9"c Then
                i = cc + 2
            Else
                i = cc + 1
            End If
            Dim buf = New Char(i - 1) {}
            For i = 0 To cc - 1
                buf(i) = lpstrText(i)
            Next i
            If checkchar > "9"c Then
                buf(i) = "1"c
                i = i + 1
                buf(i) = "0"c
                i = i + 1
            Else
                buf(i) = checkchar
                i = i + 1
            End If
            ls = MsiCheckCharSum(buf, i)
            Dim chk As Integer = ls Mod 10
            If chk = 0 Then
                chk = 0
            Else
                chk = 10 - chk
            End If
            Return ChrW(AscW("0"c) + chk)
        End Function

        ''' <summary>
        ''' Doubles every second digit starting from the rightmost and adds the digits of that
        ''' doubled number, carrying between positions, then adds the remaining digits. For "1234":
        ''' 4·2 = 8 and 2·2 = 4, plus 3 and 1, gives 16. For "55": 5·2 = 10 adds 0 and then the
        ''' carry 1, plus 5, gives 6. Digits are read as their offset from '0'.
        ''' </summary>
        Friend Shared Function MsiCheckCharSum(ByVal lpstrText As Char(), ByVal cc As Integer) As Integer
            Dim sum As Integer = 0
            Dim carry As Integer = 0
            Dim i As Integer = cc - 1
            While i >= 0
                Dim s As Integer = carry + 2 * (AscW(lpstrText(i)) - AscW("0"c))
                sum += s Mod 10
                carry = s \ 10
                i -= 2
            End While
            sum += carry
            i = cc - 2
            While i >= 0
                sum += AscW(lpstrText(i)) - AscW("0"c)
                i -= 2
            End While
            Return sum
        End Function

        ''' <summary>
        ''' Rejects null, empty or any non-digit input with Nothing, then copies the digits and
        ''' appends check characters. A first check above '9' takes two positions, written as "1"
        ''' and "0". A second check, when BCS_2CHECKCHARS is set, is computed from the original
        ''' digits and cc, not from the extended buffer.
        ''' </summary>
        Public Overrides Function ValidateData(ByVal data As Char(), ByVal cc As Integer) As Char()
            Dim buf As Char() = Nothing
            If data Is Nothing OrElse cc <= 0 Then
                Return Nothing
            End If
            For i As Integer = 0 To cc - 1
                If data(i) < "0"c OrElse data(i) > "9"c Then
                    Return Nothing
                End If
            Next i

            Dim finalLength As Integer = cc
            Dim checkChar As Char = ControlChars.NullChar
            If (bdStyle And BCS_CHECKCHAR) <> 0 Then
                checkChar = CalcCheckChar(data, cc)
                If checkChar > "9"c Then
                    finalLength += 2
                Else
                    finalLength += 1
                End If
            End If
            If (bdStyle And BCS_2CHECKCHARS) <> 0 Then
                finalLength += 1
            End If

            buf = New Char(finalLength - 1) {}

            ' After the copy loop, j equals cc; from then on it marks the next free slot, so the
            ' second check lands after one or two first-check positions.
            Dim j As Integer = 0
            For j = 0 To cc - 1
                buf(j) = data(j)
            Next j

            If (bdStyle And BCS_CHECKCHAR) <> 0 Then
                If checkChar > "9"c Then
                    buf(j) = "1"c
                    j = j + 1
                    buf(j) = "0"c
                    j = j + 1
                Else
                    buf(j) = checkChar
                    j = j + 1
                End If
            End If

            If (bdStyle And BCS_2CHECKCHARS) <> 0 Then
                buf(j) = Calc2ndCheckChar(data, cc)
                j = j + 1
            End If

            Return buf

        End Function

    End Class

End Namespace

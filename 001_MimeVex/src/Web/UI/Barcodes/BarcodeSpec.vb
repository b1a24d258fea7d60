Namespace Web.UI.Barcodes

    ''' <summary>
    ''' Base for one symbology. A subclass fills the bd fields in its constructor and overrides the
    ''' per-character and check-character hooks.
    ''' </summary>
    Friend MustInherit Class BarcodeSpec

        Protected Sub New()
        End Sub

        'Bar bar values
        Friend bdType As BarcodeType 'One of the above types.
        Friend bdStyle As UInt32 'A sum of some of the above style bits.
        Friend bdTypeName As String 'Barcode name.
        Friend bdLongBars As Byte 'Long bars when bdStyle & BCS_LONGBARS
        Friend bdCharBitNum As Byte 'Character bar code length - Number of digits that defines one barcode character.
        Friend bdCharNum As Int16 'Number of different characters being encoded
        Friend bdTextLen As Int16 'Length of data, usually default data length, length of fixed length bar codes.
        Friend bdCharsetSel As Byte() 'choose default character set for all positions (when bdCharsetSel = Nothing)
        Friend bdCentralCharInd As Byte   '/* Index of the special central characters. */
        Friend bdBarExtNum As Byte        '/* NO. Of extents in the collections of bar extensions */
        Friend bdBarExt As Byte()         '/* Total size of variable bar extension in each bar interval. */
        Friend bdSpaceExtNum As Byte      '/* NO. Of extents in the collections of space extensions. */
        Friend bdSpaceExt As Byte()    '/* Total size of variable space extension in each bar interval. */
        Friend bdInterCharExt As Byte       '/* Standard space between characters. */
        Friend bdLeftMargin As Byte         '/* Standard margins. */
        Friend bdTopMargin As Byte          '/* Standard margins. */
        Friend bdRightMargin As Byte        '/* Standard margins. */
        Friend bdBottomMargin As Byte       '/* Standard margins. */
        Friend bdCentralMargin As Byte      '/* Standard margins. */
        'Bar code characters information
        Friend bdCharset As CharDef()() 'Character sets (Variable Length).

        'Bar bar values for second bar code PDF417, SuperCode
        Friend bdStyle2 As UInt32 'A sum of some of the above style bits.
        Friend bdTextLen2 As Int16 'Length of data, usually default data length, length of fixed length bar codes.
        Friend bdCharset2 As CharDef()() 'Character sets (Variable Length).
        Friend bdCharsetSel2() As Byte 'choose default character set for all positions (when bdCharsetSel = Nothing)

        Public MustOverride Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef

        Public Overridable Function CalcCharDef2(ByVal aaABC As CharDef()(), ByVal aCharsetSel() As Byte, ByVal text() As Char, ByVal ind As Integer) As CharDef
            Return Nothing
        End Function


        ''' <summary>
        ''' This default is for codes without a check character. A subclass that sets BCS_CHECKCHAR
        ''' overrides it, or NullChar fills the check position.
        ''' </summary>
        Public Overridable Function CalcCheckChar(ByVal acText() As Char, ByVal cc As Integer) As Char
            Return ControlChars.NullChar
        End Function
        '/* Calculate second check characters for bar codes
        Public Overridable Function Calc2ndCheckChar(ByVal acText() As Char, ByVal cc As Integer) As Char
            Return ControlChars.NullChar
        End Function


        ''' <summary>
        ''' Returns a new array holding the first cc chars plus any check chars. Returns Nothing for
        ''' null data, cc &lt;= 0, a char outside the set or a wrong length.
        ''' </summary>
        Public Overridable Function ValidateData(ByVal data() As Char, ByVal cc As Integer) As Char()
            Dim actualTextLen As Integer = bdTextLen
            Dim buf As Char() = Nothing
            ' note: there is no size limitation on Variable Length Bar Codes
            If data Is Nothing OrElse cc <= 0 Then
                Return Nothing
            End If

            Dim i As Integer = 0
            Dim j As Integer = 0
            While i < cc
                j = 0
                ' Entries 0 to 4 of bdCharset(0) are reserved, so character j of the set sits at
                ' index 5 + j.
                While j < bdCharNum
                    ' A char with bit 7 set names a set position directly. Clearing that bit (mask
                    ' 65407) gives the index, which must be below bdCharNum; ChrW(&H83) selects
                    ' position 3.
                    If (AscW(data(i)) And &H80) <> 0 Then
                        Dim c As Char = ChrW(AscW(data(i)) And 65407)
                        If AscW(c) < bdCharNum Then Exit While
                        Return Nothing
                    Else
                        If ((bdStyle And BCS_CASESENSITIVE) <> 0) Then
                            If data(i) = bdCharset(0)(5 + j)._BCGETCHARCODE() Then Exit While
                        Else
                            ' Without BCS_CASESENSITIVE a letter matches in either case.
                            If Char.ToUpper(data(i)) = Char.ToUpper(bdCharset(0)(5 + j)._BCGETCHARCODE()) Then Exit While
                        End If
                    End If
                    j += 1
                End While
                If j >= bdCharNum Then
                    Return Nothing
                End If
                i += 1
            End While
            Dim checkChar As Char
            If (bdStyle And BCS_FIXEDLENGTH) <> 0 Then

                ' here is considered the start and stop char which need to have the
                ' same height.
                If (bdStyle And BCS_CHECKCHAR) <> 0 Then
                    ' Accepts the data alone (bdTextLen - 1 chars) or the data plus its check
                    ' char. A supplied check char must equal the computed one.
                    If (cc <> actualTextLen - 1 AndAlso cc <> actualTextLen) Then
                        Return Nothing
                    End If
                    ' The sum always covers the first bdTextLen - 1 chars, so a supplied check
                    ' char never enters its own sum.
                    checkChar = CalcCheckChar(data, actualTextLen - 1)
                    If cc = actualTextLen AndAlso checkChar <> data(bdTextLen - 1) Then Return Nothing
                    buf = New Char(actualTextLen - 1) {}
                    Dim k As Integer = 0
                    ' A VB For counter ends one past its last value, so k is left at buf.Length -
                    ' 1, the check position.
                    For k = 0 To buf.Length - 2
                        buf(k) = data(k)
                    Next k
                    buf(k) = checkChar
                Else
                    If cc <> actualTextLen Then
                        Return Nothing
                    End If
                    buf = New Char(cc - 1) {}
                    For h As Integer = 0 To buf.Length - 1
                        buf(h) = data(h)
                    Next h
                End If
                Return buf
            End If

            ' Interleaved output must have an even length.
            If (bdStyle And BCS_INTERLEAVED) <> 0 Then
                If (bdStyle And BCS_CHECKCHAR) <> 0 Then
                    ' An odd count gets the check appended, so 5 chars give 6. With an even count
                    ' the last char is taken as the supplied check and verified against the first
                    ' cc - 1.
                    checkChar = CalcCheckChar(data, If(cc Mod 2 = 0, cc - 1, cc))
                    If cc Mod 2 = 0 AndAlso checkChar <> data(cc - 1) Then
                        Return Nothing
                    End If
                    Dim finalLength As Integer = If(cc Mod 2 = 0, cc, cc + 1)
                    buf = New Char(finalLength - 1) {}
                    Dim k As Integer = 0
                    For k = 0 To cc - 1
                        buf(k) = data(k)
                    Next k
                    buf(finalLength - 1) = checkChar
                Else
                    If cc Mod 2 <> 0 Then
                        Return Nothing
                    End If
                    buf = New Char(cc - 1) {}
                    For k As Integer = 0 To buf.Length - 1
                        buf(k) = data(k)
                    Next k
                End If
                Return buf
            End If

            ' Variable length keeps the data as given and adds one slot per check flag, the second
            ' check after the first.
            Dim finalLength1 As Integer = cc
            If (bdStyle And BCS_CHECKCHAR) <> 0 Then
                finalLength1 += 1
            End If
            If (bdStyle And BCS_2CHECKCHARS) <> 0 Then
                finalLength1 += 1
            End If

            buf = New Char(finalLength1 - 1) {}

            For k As Integer = 0 To cc - 1
                buf(k) = data(k)
            Next k
            If (bdStyle And BCS_CHECKCHAR) <> 0 Then
                ' Both check chars are computed from the original cc chars, not from the buffer
                ' holding the first.
                buf(cc) = CalcCheckChar(data, cc)
            End If
            If (bdStyle And BCS_2CHECKCHARS) <> 0 Then
                buf(cc + 1) = Calc2ndCheckChar(data, cc)
            End If

            Return buf

        End Function

        Public Const BCLB_STARTCHAR As Byte = 1 << 0
        '/* if bdStyle & BCS_CODABAR_DEFAULT */
        Public Const BCLB_STOPCHAR As Byte = 1 << 1
        '/* if bdStyle & BCS_CODABAR_DEFAULT */
        Public Const BCLB_CENTRALCHAR As Byte = 1 << 2
        '/* if bdStyle & BCS_CODABAR_DEFAULT */
        Public Const BCLB_FIRSTCHAR As Byte = 1 << 3
        '/* if bdStyle & BCS_NEC_2OF5 */
        Public Const BCLB_LASTCHAR As Byte = 1 << 4
        '/* if bdStyle & BCS_NEC_2OF5 */

#Region " CONST "
        ''' <summary>
        ''' These are bits for bdStyle, combined by sum. For example 26 = BCS_CONTINUOUS +
        ''' BCS_STARTCHAR + BCS_STOPCHAR.
        ''' </summary>
        Public Const BCS_INTERLEAVED As UInt32 = 1 << 0
        'Interleaved bar code.
        Public Const BCS_CONTINUOUS As UInt32 = 1 << 1
        'Continuous bar code.
        Public Const BCS_FIXEDLENGTH As UInt32 = 1 << 2
        'Fixed length bar code.
        Public Const BCS_STARTCHAR As UInt32 = 1 << 3
        'Start char is present.
        Public Const BCS_STOPCHAR As UInt32 = 1 << 4
        'Stop char is present.
        Public Const BCS_CENTRALCHAR As UInt32 = 1 << 5
        'Central char bar code is present.
        Public Const BCS_CHECKCHAR As UInt32 = 1 << 9
        Public Const BCS_HIDECHECKCHAR As UInt32 = 1 << 13
        'hide if BC_HIDE_CHECK_CHAR is defined
        Public Const BCS_SEPCHAR As UInt32 = 1 << 6
        'Special separation character (for same bar code with two character sets).
        Public Const BCS_1WIDTHxHEIGHTS As UInt32 = 1 << 16
        'Bars have constant widths and constant heights.
        Public Const BCS_2BARHEIGHTS As UInt32 = 1 << 11
        'Two height (used in POSTNET code).
        Public Const BCS_1WIDTH2HEIGHTS As UInt32 = 1 << 16
        'Bars have only one width and one height (used in POSTNET code).
        Public Const BCS_PATCHED As UInt32 = 1 << 10
        'Patched procedure is used instead of GetBarCode() (it is defined bdCalcWidth) to get bar width.
        Public Const BCS_CASESENSITIVE As UInt32 = 1 << 15
        'Usually character is encoded both as upper and as lower case for characters from A to Z so all Latin upper case letters are lowered. This flag when it is defined will help to avoid uppering of character.
        Public Const BCS_NOCAPTION As UInt32 = 1 << 17
        'Barcode with this will not have the caption

        '2 start and stop char
        Public Const BCS_2CHARSETS As UInt32 = 1 << 7
        'Character bar code has two different character sets.
        Public Const BCS_2STARTCHARS As UInt32 = 1 << 12
        'Two start chars are present.
        Public Const BCS_2CHECKCHARS As UInt32 = 1 << 14 'new use for PDF417
        Public Const BCS_3CHARSETS As UInt32 = 1 << 8
        'Character bar code has 3 different character sets.
#End Region


    End Class

End Namespace

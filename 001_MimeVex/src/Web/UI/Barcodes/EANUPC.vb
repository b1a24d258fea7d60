' Chooses the CharDef for each position of a digit string and computes a check digit. Each
' s_Calc*CharDef function takes a jagged array of CharDef tables, a byte selector table and the
' digit characters. A negative position fetches one of the fixed entries at the head of table 0. A
' non-negative position picks a table from one bit of a selector byte, then takes the digit's
' entry five slots in. The shared tables below follow that layout.
Option Explicit On
Option Strict On

Imports System

Namespace Web.UI.Barcodes

    Friend Class EANUPC

        ''' <summary>
        ''' Positions -1 to -4 map to slots 0 to 3 of table 0. Otherwise the first two digits form a
        ''' number, and its remainder by 4 picks a selector byte. Position 0 reads bit 1 of that
        ''' byte and position 1 reads bit 0, and a set bit chooses table 1. With a selector of 2
        ''' (binary 10), digit 0 comes from table 1 and digit 1 from table 0. Any other position
        ''' gives Nothing.
        ''' </summary>
        Public Shared Function s_CalcAdd2CharDef(ByVal aaABC As CharDef()(), _
                                                 ByVal aCharsetSel() As Byte, _
                                                 ByVal text() As Char, _
                                                 ByVal ind As Integer) As CharDef

            If ind < 0 AndAlso ind >= -4 Then
                ind = -ind - 1
                Return aaABC(0)(ind) ' all A
            End If

            Dim val As Integer = (AscW(text(0)) - &H30) * 10 + (AscW(text(1)) - &H30)
            Dim charsetSel As Byte = aCharsetSel(val Mod 4)

            If ind = 0 OrElse ind = 1 Then
                If ind = 0 Then
                    val = If((charsetSel And 2) = 0, 0, 1)
                ElseIf ind = 1 Then
                    val = If((charsetSel And 1) = 0, 0, 1)
                End If
                Return aaABC(val)(AscW(text(ind)) - &H30 + 5)
            End If

            Return Nothing
        End Function

        Public Shared Function s_CalcAdd5CharDef(ByVal aaABC As CharDef()(), _
                                                 ByVal aCharsetSel() As Byte, _
                                                 ByVal text() As Char, _
                                                 ByVal ind As Integer) As CharDef

            If ind < 0 AndAlso ind >= -4 Then
                ind = -ind - 1
                Return aaABC(0)(ind) ' parity A
            End If

            ' Digits 0, 2 and 4 are weighted by 3 and digits 1 and 3 by 9, keeping only the last
            ' digit of the total. For "12345" this is 3*(1+3+5) + 9*(2+4) = 81, so selector 1 is
            ' read. Position i then tests bit 4-i, so position 0 uses the highest of the five
            ' bits.
            Dim val As Integer = AscW(text(4)) - &H30 + AscW(text(2)) - &H30 + AscW(text(0)) - &H30
            val *= 3
            val += 9 * (AscW(text(3)) - &H30 + AscW(text(1)) - &H30)
            val = val Mod 10
            Dim charsetSel As Byte = aCharsetSel(val)

            If ind >= 0 AndAlso ind <= 4 Then
                val = If((charsetSel And (1 << (4 - ind))) = 0, 0, 1)
                Return aaABC(val)(AscW(text(ind)) - &H30 + 5)
            End If

            Return Nothing
        End Function

        Public Shared Function s_CalcCharDef(ByVal aaABC As CharDef()(), _
                                             ByVal aCharsetSel() As Byte, _
                                             ByVal text() As Char, _
                                             ByVal ind As Integer) As CharDef

            Dim val As Integer

            ' Position 0 produces no CharDef; its digit only chooses the selector below.
            If ind = 0 Then Return Nothing

            If ind < 0 AndAlso ind >= -3 Then
                ind = -ind - 1
                Return aaABC(0)(ind) ' all A
            End If

            ' Positions 7 and up always take table 2. Positions 1 to 6 read bits 5 down to 0 of
            ' the selector picked by the leading digit, so position 1 tests bit 5 and position 6
            ' tests bit 0.
            If ind >= 7 Then
                val = 2
            Else
                Dim charsetSel As Byte = aCharsetSel(AscW(text(0)) - &H30)

                val = If((charsetSel And (1 << (6 - ind))) = 0, 0, 1)
            End If
            Return aaABC(val)(AscW(text(ind)) - &H30 + 5)
        End Function

        ''' <summary>
        ''' Reads the first twelve characters. Digits at odd indexes 1 to 11 are summed and tripled,
        ''' digits at even indexes 0 to 10 are added unweighted, and the check digit brings the
        ''' total up to a multiple of ten. For "012345678901" the total is 26*3 + 20 = 98, giving
        ''' '2'. A total that is already a multiple of ten gives 10, which is returned as '0'.
        ''' </summary>
        Public Shared Function s_CalcCheckChar(ByVal acText() As Char, ByVal cc As Integer) As Char
            Dim sum As Integer = 0
            Dim v As Integer
            Dim ind As Integer

            'checksum
            For ind = 11 To 1 Step -2
                sum += AscW(acText(ind)) - &H30
            Next
            sum *= 3
            Dim sum2 As Integer = 0
            For ind = 10 To 0 Step -2
                sum2 += AscW(acText(ind)) - &H30
            Next
            sum += sum2
            v = 10 - sum Mod 10
            If v <> 10 Then
                Return ChrW(v + &H30)
            End If
            Return "0"c
        End Function


        ''' <summary>
        ''' Each selector byte is read one bit per position, and a set bit means table 1. _add2_sel
        ''' is indexed by the two-digit value mod 4, and _add5_sel by the weighted sum mod 10.
        ''' </summary>
        Public Shared ReadOnly _add2_sel() As Byte = {0, 1, 2, 3}
        Public Shared ReadOnly _add5_sel() As Byte = {24, 20, 18, 17, _
                                                      12, 6, 3, 10, _
                                                      9, 5}

        ''' <summary>
        ''' Each CharDef table has five leading fixed entries, reached through negative positions,
        ''' followed by digits 0 to 9 at slots 5 to 14, which is why lookups add 5. The add-on
        ''' tables share their digit entries with _chardef_eana and _chardef_eanb.
        ''' </summary>
        Public Shared ReadOnly _chardef_add2a() As CharDef = { _
            New CharDef(4, &H45), _
            New CharDef(0, 0), _
            New CharDef(0, 0), _
            New CharDef(2, &H1), _
            New CharDef(0, 0), _
            New CharDef("0"c, &H51), _
            New CharDef("1"c, &H141), _
            New CharDef("2"c, &H105), _
            New CharDef("3"c, &H551), _
            New CharDef("4"c, &H405), _
            New CharDef("5"c, &H501), _
            New CharDef("6"c, &H455), _
            New CharDef("7"c, &H545), _
            New CharDef("8"c, &H515), _
            New CharDef("9"c, &H45)}

        Public Shared ReadOnly _chardef_add2b() As CharDef = { _
            New CharDef(4, &H45), _
            New CharDef(0, 0), _
            New CharDef(0, 0), _
            New CharDef(2, &H1), _
            New CharDef(0, 0), _
            New CharDef("0"c, &H415), _
            New CharDef("1"c, &H505), _
            New CharDef("2"c, &H145), _
            New CharDef("3"c, &H401), _
            New CharDef("4"c, &H151), _
            New CharDef("5"c, &H541), _
            New CharDef("6"c, &H11), _
            New CharDef("7"c, &H101), _
            New CharDef("8"c, &H41), _
            New CharDef("9"c, &H115)}

        Public Shared ReadOnly _chardef_eana() As CharDef = { _
            New CharDef(3, &H11), _
            New CharDef(5, &H44), _
            New CharDef(3, &H11), _
            New CharDef(0, 0), New CharDef(0, 0), _
            New CharDef("0"c, &H51), _
            New CharDef("1"c, &H141), _
            New CharDef("2"c, &H105), _
            New CharDef("3"c, &H551), _
            New CharDef("4"c, &H405), _
            New CharDef("5"c, &H501), _
            New CharDef("6"c, &H455), _
            New CharDef("7"c, &H545), _
            New CharDef("8"c, &H515), _
            New CharDef("9"c, &H45)}

        Public Shared ReadOnly _chardef_eanb() As CharDef = { _
            New CharDef(3, &H11), _
            New CharDef(5, &H44), _
            New CharDef(3, &H11), _
            New CharDef(0, 0), New CharDef(0, 0), _
            New CharDef("0"c, &H415), _
            New CharDef("1"c, &H505), _
            New CharDef("2"c, &H145), _
            New CharDef("3"c, &H401), _
            New CharDef("4"c, &H151), _
            New CharDef("5"c, &H541), _
            New CharDef("6"c, &H11), _
            New CharDef("7"c, &H101), _
            New CharDef("8"c, &H41), _
            New CharDef("9"c, &H115)}

        ''' <summary>
        ''' Has the same layout and leading entries as the A and B tables, with its own digit
        ''' entries.
        ''' </summary>
        Public Shared ReadOnly _chardef_eanc() As CharDef = { _
            New CharDef(3, &H11), _
            New CharDef(5, &H44), _
            New CharDef(3, &H11), _
            New CharDef(0, 0), New CharDef(0, 0), _
            New CharDef("0"c, &H1504), _
            New CharDef("1"c, &H1414), _
            New CharDef("2"c, &H1450), _
            New CharDef("3"c, &H1004), _
            New CharDef("4"c, &H1150), _
            New CharDef("5"c, &H1054), _
            New CharDef("6"c, &H1100), _
            New CharDef("7"c, &H1010), _
            New CharDef("8"c, &H1040), _
            New CharDef("9"c, &H1510)}

        ''' <summary>
        ''' Indexed by the leading digit in s_CalcCharDef, which reads the low six bits of the
        ''' chosen byte.
        ''' </summary>
        Public Shared ReadOnly _ean_sel() As Byte = {0, 11, 13, 14, 19, 25, 28, 21, 22, 26}

    End Class

End Namespace

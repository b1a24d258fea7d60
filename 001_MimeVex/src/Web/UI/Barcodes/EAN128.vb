Namespace Web.UI.Barcodes
    ''' <summary>
    ''' Code 128 and EAN-128 (Code 128 with FNC1 after the start char). Each subset table holds
    ''' the start (0), stop (2) and the 103 symbol values from entry 5. A value is 6 stripes of 3
    ''' bits, widths 1 to 4 modules; a text char with bit 7 set names a value directly, as the
    ''' check char does.
    ''' </summary>
    Friend MustInherit Class EAN128
        Inherits BarcodeSpec

        ' Bar and space widths of values 0 to 106 (103-105 start A/B/C, 106 stop).
        Private Shared ReadOnly _widths As String() = {
            "212222", "222122", "222221", "121223", "121322", "131222", "122213", "122312", "132212", "221213",
            "221312", "231212", "112232", "122132", "122231", "113222", "123122", "123221", "223211", "221132",
            "221231", "213212", "223112", "312131", "311222", "321122", "321221", "312212", "322112", "322211",
            "212123", "212321", "232121", "111323", "131123", "131321", "112313", "132113", "132311", "211313",
            "231113", "231311", "112133", "112331", "132131", "113123", "113321", "133121", "313121", "211331",
            "231131", "213113", "213311", "213131", "311123", "311321", "331121", "312113", "312311", "332111",
            "314111", "221411", "431111", "111224", "111422", "121124", "121421", "141122", "141221", "112214",
            "112412", "122114", "122411", "142112", "142211", "241211", "221114", "413111", "241112", "134111",
            "111242", "121142", "121241", "114212", "124112", "124211", "411212", "421112", "421211", "212141",
            "214121", "412121", "111143", "111341", "131141", "114113", "114311", "411113", "411311", "113141",
            "114131", "311141", "411131", "211412", "211214", "211232", "2331112"}

        Friend Const FNC1 As Integer = 102

        Friend Shared ReadOnly _chardef_ean128_a As CharDef() = MakeSubset(103)
        Friend Shared ReadOnly _chardef_ean128_b As CharDef() = MakeSubset(104)
        Friend Shared ReadOnly _chardef_ean128_c As CharDef() = MakeSubset(105)

        ''' <summary>
        ''' Builds a CharDef with bit 7 set (3-bit stripes) from bar/space widths, the first
        ''' width leftmost, so at the highest stripe.
        ''' </summary>
        Friend Shared Function FromWidths(ByVal widths As String) As CharDef
            Dim n As Integer = widths.Length
            Dim cd As New CharDef(&H80 Or n, 0UI)
            For k As Integer = 0 To n - 1
                Dim stripe As UInt32 = CUInt((AscW(widths(k)) - &H31) << 1)
                If k Mod 2 = 0 Then stripe = stripe Or 1UI
                cd._BCSETSTRIPE(n - 1 - k, stripe)
            Next
            Return cd
        End Function

        Private Shared Function MakeSubset(ByVal startValue As Integer) As CharDef()
            Dim t As CharDef() = New CharDef(5 + 103 - 1) {}
            t(0) = FromWidths(_widths(startValue))
            t(1) = New CharDef()
            t(2) = FromWidths(_widths(106))
            t(3) = New CharDef()
            t(4) = New CharDef()
            For v As Integer = 0 To 102
                t(5 + v) = FromWidths(_widths(v))
            Next
            Return t
        End Function

        ''' <summary>
        ''' The symbol value of text(ind) in a subset (0 A, 1 B, 2 C), or -1 when it has none. In
        ''' subset C a value covers two digits; the second gives -2 (no bars).
        ''' </summary>
        Friend Shared Function s_C128Value(ByVal subset As Integer, ByVal text As Char(), ByVal ind As Integer) As Integer
            Dim c As Integer = AscW(text(ind))
            If (c And &H80) <> 0 Then
                Return If((c And &H7F) < 103, c And &H7F, -1)
            End If
            Select Case subset
                Case 0
                    If c < 32 Then Return c + 64
                    If c < 96 Then Return c - 32
                Case 1
                    If c >= 32 AndAlso c < 128 Then Return c - 32
                Case 2
                    If c >= &H30 AndAlso c <= &H39 Then
                        Dim k As Integer = ind
                        While k > 0 AndAlso text(k - 1) >= "0"c AndAlso text(k - 1) <= "9"c
                            k -= 1
                        End While
                        If (ind - k) Mod 2 = 1 Then Return -2
                        If ind + 1 >= text.Length OrElse text(ind + 1) < "0"c OrElse text(ind + 1) > "9"c Then Return -1
                        Return (c - &H30) * 10 + AscW(text(ind + 1)) - &H30
                    End If
            End Select
            Return -1
        End Function

        ''' <summary>
        ''' -1 start, -3 stop, -5 the FNC1 that follows the start of EAN-128.
        ''' </summary>
        Public Shared Function s_C128CharDef(ByVal subset As Integer, ByVal aaABC As CharDef()(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            Select Case ind
                Case -1 : Return aaABC(subset)(0)
                Case -3 : Return aaABC(subset)(2)
                Case -5 : Return aaABC(subset)(5 + FNC1)
            End Select
            If ind < 0 OrElse ind >= text.Length Then Return Nothing
            Dim v As Integer = s_C128Value(subset, text, ind)
            If v < 0 Then Return Nothing
            Return aaABC(subset)(5 + v)
        End Function

        ''' <summary>
        ''' Weighted sum mod 103 of the start value and the symbol values (FNC1 first for EAN),
        ''' returned as a direct value char.
        ''' </summary>
        Public Shared Function s_C128CheckChar(ByVal subset As Integer, ByVal isEAN As Boolean, ByVal text As Char(), ByVal cc As Integer) As Char
            Dim sum As Integer = 103 + subset
            Dim pos As Integer = 1
            If isEAN Then
                sum += FNC1
                pos = 2
            End If
            For i As Integer = 0 To cc - 1
                Dim v As Integer = s_C128Value(subset, text, i)
                If v >= 0 Then
                    sum += v * pos
                    pos += 1
                End If
            Next
            Return ChrW(&H80 Or (sum Mod 103))
        End Function

        ''' <summary>
        ''' 0 for subset A, 1 for B, 2 for C.
        ''' </summary>
        Private ReadOnly Property Subset() As Integer
            Get
                Select Case bdType
                    Case BarcodeType.EAN128A, BarcodeType.CODE128A : Return 0
                    Case BarcodeType.EAN128B, BarcodeType.CODE128B : Return 1
                End Select
                Return 2
            End Get
        End Property

        ''' <summary>
        ''' Accepts the chars the subset encodes (subset C: an even run of digits) and chars that
        ''' name a value directly; appends the check char.
        ''' </summary>
        Public Overrides Function ValidateData(ByVal data As Char(), ByVal cc As Integer) As Char()
            If data Is Nothing OrElse cc <= 0 Then Return Nothing
            For i As Integer = 0 To cc - 1
                Dim v As Integer = s_C128Value(Subset, data, i)
                If v = -1 Then Return Nothing
            Next
            Dim buf As Char() = New Char(cc) {}
            Array.Copy(data, buf, cc)
            buf(cc) = CalcCheckChar(data, cc)
            Return buf
        End Function

        Protected Sub InitSpec(ByVal type As BarcodeType, ByVal name As String, ByVal isEAN As Boolean)
            bdType = type
            bdTypeName = name
            ' Without FNC1 Code 128 has no second start char.
            bdStyle = If(isEAN, 45850UI, 45850UI And Not BCS_2STARTCHARS)
            bdLongBars = 0
            bdCharBitNum = 6
            bdCharNum = 103
            bdTextLen = 0
            bdCentralCharInd = 0
            bdBarExtNum = 4
            bdBarExt = New Byte() {1, 2, 3, 4}
            bdSpaceExtNum = 4
            bdSpaceExt = New Byte() {1, 2, 3, 4}
            bdInterCharExt = 0
            bdLeftMargin = 10
            bdTopMargin = 1
            bdRightMargin = 10
            bdBottomMargin = 1
            bdCentralMargin = 0
            bdCharset = New CharDef()() {_chardef_ean128_a, _chardef_ean128_b, _chardef_ean128_c}
            bdCharsetSel = Nothing
            bdStyle2 = 0UI
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub
    End Class
End Namespace

Namespace Web.UI.Barcodes
    ''' <summary>
    ''' Code 93: 47 values of 3 bars and 3 spaces (9 modules), start and stop chars and two check
    ''' characters (C and K). Values 43 to 46 are the shift chars, written as direct value chars
    ''' (bit 7 set) when a check char takes them.
    ''' </summary>
    Friend Class Code93
        Inherits BarcodeSpec

        ''' <summary>
        ''' The 43 plain chars in value order, so a char's index is its symbol value 0 to 42.
        ''' </summary>
        Private Const _chars As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%"

        ' The 9-module patterns of values 0 to 46 and of the start/stop char, 1 = bar.
        Private Shared ReadOnly _patterns As Integer() = {
            &H114, &H148, &H144, &H142, &H128, &H124, &H122, &H150, &H112, &H10A,
            &H1A8, &H1A4, &H1A2, &H194, &H192, &H18A, &H168, &H164, &H162, &H134,
            &H11A, &H158, &H14C, &H146, &H12C, &H116, &H1B4, &H1B2, &H1AC, &H1A6,
            &H196, &H19A, &H16C, &H166, &H136, &H13A, &H12E, &H1D4, &H1D2, &H1CA,
            &H16E, &H176, &H1AE, &H126, &H1DA, &H1D6, &H132, &H15E}

        ''' <summary>
        ''' Shared initializers run in declaration order, so this must stay after _patterns, which
        ''' MakeTable reads.
        ''' </summary>
        Private Shared ReadOnly _chardef_93 As CharDef() = MakeTable()

        ''' <summary>
        ''' Run lengths of a 9-module pattern, leftmost first.
        ''' </summary>
        Private Shared Function Runs(ByVal pattern As Integer, ByVal bits As Integer) As String
            Dim sb As New System.Text.StringBuilder()
            Dim run As Integer = 0
            ' prev starts at 1 so the leading bar opens the first run; &H114 (100010100) yields
            ' "131112".
            Dim prev As Integer = 1
            For b As Integer = bits - 1 To 0 Step -1
                Dim bit As Integer = (pattern >> b) And 1
                If bit <> prev Then
                    ' Each run length is stored as a digit char, the form EAN128.FromWidths reads.
                    sb.Append(ChrW(&H30 + run))
                    run = 0
                    prev = bit
                End If
                run += 1
            Next
            sb.Append(ChrW(&H30 + run))
            Return sb.ToString()
        End Function

        Private Shared Function MakeTable() As CharDef()
            ' Same layout as the Code 128 tables: start at 0, stop at 2, empty entries 1, 3 and 4,
            ' values from entry 5.
            Dim t As CharDef() = New CharDef(5 + 47 - 1) {}
            t(0) = EAN128.FromWidths(Runs(_patterns(47), 9))
            t(1) = New CharDef()
            ' The stop char ends with one more bar.
            t(2) = EAN128.FromWidths(Runs((_patterns(47) << 1) Or 1, 10))
            t(3) = New CharDef()
            t(4) = New CharDef()
            For v As Integer = 0 To 46
                t(5 + v) = EAN128.FromWidths(Runs(_patterns(v), 9))
                ' Each value carries a char code: bit 7 plus the plain char's code for values 0 to
                ' 42 (value 10 gets &H80 Or 65), or 1 to 4 for values 43 to 46.
                t(5 + v).SetCharCode(ChrW(&H80 Or If(v < 43, AscW(_chars(v)), v - 42)))
            Next
            Return t
        End Function

        Public Sub New()
            MyBase.New()
            bdType = BarcodeType.CODE93
            bdTypeName = "Code 93"
            bdStyle = &H18UI Or BCS_CONTINUOUS Or BCS_CHECKCHAR Or BCS_2CHECKCHARS
            bdLongBars = 0
            bdCharBitNum = 6
            bdCharNum = 47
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
            ' Only slot 0 holds a table, and CalcCharDef reads only aaABC(0); bdCharsetSel stays
            ' Nothing as there is no set to choose.
            bdCharset = New CharDef()() {_chardef_93, Nothing, Nothing}
            bdCharsetSel = Nothing
            bdStyle2 = 0
            bdTextLen2 = 0
            bdCharset2 = Nothing
            bdCharsetSel2 = Nothing
        End Sub

        ''' <summary>
        ''' The value of a char: a direct value char, or its place in the 43 plain chars.
        ''' </summary>
        Private Shared Function Value(ByVal c As Char) As Integer
            ' A char with bit 7 set gives its low 7 bits; any other gives its place after
            ' upper-casing, or -1 when it is not in the table.
            If (AscW(c) And &H80) <> 0 Then Return AscW(c) And &H7F
            Return _chars.IndexOf(Char.ToUpper(c))
        End Function

        Private Shared Function ToChar(ByVal v As Integer) As Char
            If v < 43 Then Return _chars(v)
            ' Values 43 to 46 have no plain char, so they come back as direct value chars, e.g. 45
            ' as &HAD.
            Return ChrW(&H80 Or v)
        End Function

        Public Overrides Function CalcCharDef(ByVal aaABC As CharDef()(), ByVal aCharsetSel As Byte(), ByVal text As Char(), ByVal ind As Integer) As CharDef
            ' -1 maps to entry 0 (start) and -3 to entry 2 (stop).
            If ind = -1 OrElse ind = -3 Then Return aaABC(0)(-ind - 1)
            If ind < 0 OrElse ind >= text.Length Then Return Nothing
            Dim v As Integer = Value(text(ind))
            ' A char outside the table, or a direct value above 46, has no bars and gives Nothing.
            If v < 0 OrElse v > 46 Then Return Nothing
            Return aaABC(0)(5 + v)
        End Function

        ''' <summary>
        ''' Weights 1 to maxWeight, repeating, from the rightmost char; mod 47.
        ''' </summary>
        Private Shared Function WeightedCheck(ByVal values As List(Of Integer), ByVal maxWeight As Integer) As Integer
            Dim sum As Integer = 0
            Dim w As Integer = 1
            ' Walks from the last char so that the rightmost one gets weight 1.
            For i As Integer = values.Count - 1 To 0 Step -1
                sum += values(i) * w
                w += 1
                ' The weight wraps after maxWeight (20 for C, 15 for K), so in C the 21st char
                ' from the right has weight 1 again.
                If w > maxWeight Then w = 1
            Next
            Return sum Mod 47
        End Function

        Private Shared Function Values(ByVal acText As Char(), ByVal cc As Integer) As List(Of Integer)
            Dim vals As New List(Of Integer)
            ' Reads only the first cc chars, so cc must not exceed the length of acText.
            For i As Integer = 0 To cc - 1
                vals.Add(Value(acText(i)))
            Next
            Return vals
        End Function

        Public Overrides Function CalcCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            ' "AB" (values 10 and 11) gives 11 * 1 + 10 * 2 = 31, so C is "V".
            Return ToChar(WeightedCheck(Values(acText, cc), 20))
        End Function

        Public Overrides Function Calc2ndCheckChar(ByVal acText As Char(), ByVal cc As Integer) As Char
            Dim vals As List(Of Integer) = Values(acText, cc)
            ' K counts the C value as the rightmost char, with weight 1; C is recomputed here, not
            ' read from acText. For "AB": 31 * 1 + 11 * 2 + 10 * 3 = 83, 83 mod 47 = 36, so K is
            ' "-".
            vals.Add(WeightedCheck(vals, 20))
            Return ToChar(WeightedCheck(vals, 15))
        End Function
    End Class
End Namespace

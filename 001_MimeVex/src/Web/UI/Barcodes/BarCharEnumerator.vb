Namespace Web.UI.Barcodes
    ''' <summary>
    ''' Lays out a symbol as groups of stripes (start char, data chars, central char, stop char,
    ''' then the add-on) and hands them out one by one. Offsets are in modules from the symbol's
    ''' left edge, left margin included.
    ''' </summary>
    Friend Class BarCharEnumerator
        ''' <summary>
        ''' The groups in left-to-right order, each with its own copy of the stripes plus its
        ''' offset, width and style; the constructor builds them and nothing changes them
        ''' afterwards.
        ''' </summary>
        Private _groups As New List(Of Bars)
        ''' <summary>
        ''' The next group NextBars hands out; it only grows, so starting over takes a new
        ''' enumerator from BarcodeSymbol.EnumerateBars.
        ''' </summary>
        Private _index As Integer
        ''' <summary>
        ''' Running module position: the offset the next group gets, and once the constructor ends
        ''' the value EndOffset reports.
        ''' </summary>
        Private _pos As Integer
        Private _spec As BarcodeSpec

        Public Sub New(ByVal symbol As BarcodeSymbol)
            _spec = symbol._spec
            Dim spec As BarcodeSpec = _spec
            Dim style As UInt32 = spec.bdStyle
            ' The text with its check characters as the spec made them.
            Dim text As Char() = symbol.GetFullText()
            ' A continuous style puts no space between characters; otherwise bdInterCharExt
            ' modules follow each group.
            Dim gap As Integer = If((style And BarcodeSpec.BCS_CONTINUOUS) = 0, CInt(spec.bdInterCharExt), 0)
            Dim mainStyle As UInteger = CUInt(Bars.BGNB_MAINBARS)
            ' Starting at the left margin makes every offset count from the symbol's left edge,
            ' e.g. a margin of 10 puts the first group at 10.
            _pos = spec.bdLeftMargin

            ' The spec is asked for the start, second start, central and stop characters by the
            ' indexes -1, -5, -2 and -3; the start, central and stop ones may get long bars
            ' through LongStyle.
            If (style And BarcodeSpec.BCS_STARTCHAR) <> 0 Then
                AddGroup(spec.CalcCharDef(spec.bdCharset, spec.bdCharsetSel, text, -1), LongStyle(mainStyle, BarcodeSpec.BCLB_STARTCHAR), gap, False)
                If (style And BarcodeSpec.BCS_2STARTCHARS) <> 0 Then
                    AddGroup(spec.CalcCharDef(spec.bdCharset, spec.bdCharsetSel, text, -5), mainStyle, gap, False)
                End If
            End If
            Dim i As Integer = 0
            While i < text.Length
                ' The central character goes in just before the data character at
                ' bdCentralCharInd, and its own gap follows it.
                If (style And BarcodeSpec.BCS_CENTRALCHAR) <> 0 AndAlso i = spec.bdCentralCharInd Then
                    AddGroup(spec.CalcCharDef(spec.bdCharset, spec.bdCharsetSel, text, -2), LongStyle(mainStyle, BarcodeSpec.BCLB_CENTRALCHAR), gap, False)
                End If
                Dim grpStyle As UInteger = mainStyle
                ' The first and last data groups can be marked for long bars; a one-character text
                ' gets both marks.
                If i = 0 Then grpStyle = LongStyle(grpStyle, BarcodeSpec.BCLB_FIRSTCHAR)
                If i = text.Length - 1 Then grpStyle = LongStyle(grpStyle, BarcodeSpec.BCLB_LASTCHAR)
                If (style And BarcodeSpec.BCS_INTERLEAVED) <> 0 AndAlso i + 1 < text.Length Then
                    ' Bars from the first digit, spaces from the second.
                    Dim cd1 As CharDef = spec.CalcCharDef(spec.bdCharset, spec.bdCharsetSel, text, i)
                    Dim cd2 As CharDef = spec.CalcCharDef(spec.bdCharset, spec.bdCharsetSel, text, i + 1)
                    ' If either character has no definition no pair group is made, yet i still
                    ' moves past both characters.
                    If cd1 IsNot Nothing AndAlso cd2 IsNot Nothing Then
                        Dim pair As New CharDef()
                        pair.SetCharCode(ChrW(AscW(cd1.GetCharCode()) And &H80))
                        ' Slot 2k+1 gets the first digit's stripe k and slot 2k the second's, so
                        ' with bdCharBitNum 5 the pair has 10 stripes, spaces in slots 0, 2, 4, 6,
                        ' 8 and bars in 1, 3, 5, 7, 9.
                        For k As Integer = 0 To spec.bdCharBitNum - 1
                            pair._BCSETSTRIPE(2 * k + 1, cd1.BCGETSTRIPE(k))
                            pair._BCSETSTRIPE(2 * k, CharDef._BCTURNSTRIPETOSPACE(cd2.BCGETSTRIPE(k)))
                        Next
                        pair._BCSETNUMSTRIPE(2 * spec.bdCharBitNum)
                        AddGroup(pair, grpStyle, gap, False)
                    End If
                    i += 2
                Else
                    ' A single character left at the end of interleaved text also lands here and
                    ' is laid out alone.
                    AddGroup(spec.CalcCharDef(spec.bdCharset, spec.bdCharsetSel, text, i), grpStyle, gap, True)
                    i += 1
                End If
            End While
            If (style And BarcodeSpec.BCS_STOPCHAR) <> 0 Then
                AddGroup(spec.CalcCharDef(spec.bdCharset, spec.bdCharsetSel, text, -3), LongStyle(mainStyle, BarcodeSpec.BCLB_STOPCHAR), gap, False)
            End If
            ' No gap follows the last group: with margin 10, gap 1 and two groups of 11 modules,
            ' the groups sit at 10 and 22 and the end is 33, not 34.
            If gap > 0 AndAlso _groups.Count > 0 Then _pos -= gap

            ' The add-on follows the central margin.
            Dim addOn As Char() = symbol.GetAddOnText(False)
            If spec.bdTextLen2 > 0 AndAlso addOn IsNot Nothing Then
                ' The central margin separates the main symbol from the add-on, whose groups get
                ' no inter-character gap; separators (index -4) go only between add-on digits.
                _pos += spec.bdCentralMargin
                Dim addOnStyle As UInteger = CUInt(Bars.BGNB_ADDONBARS)
                If (spec.bdStyle2 And BarcodeSpec.BCS_STARTCHAR) <> 0 Then
                    AddGroup(spec.CalcCharDef2(spec.bdCharset2, spec.bdCharsetSel2, addOn, -1), addOnStyle, 0, False)
                End If
                For k As Integer = 0 To addOn.Length - 1
                    If k > 0 AndAlso (spec.bdStyle2 And BarcodeSpec.BCS_SEPCHAR) <> 0 Then
                        AddGroup(spec.CalcCharDef2(spec.bdCharset2, spec.bdCharsetSel2, addOn, -4), addOnStyle, 0, False)
                    End If
                    AddGroup(spec.CalcCharDef2(spec.bdCharset2, spec.bdCharsetSel2, addOn, k), addOnStyle, 0, True)
                Next
            End If
            _index = 0
        End Sub

        Private Function LongStyle(ByVal grpStyle As UInteger, ByVal longBit As Byte) As UInteger
            ' The long-bar flag is added only when the spec's bdLongBars has this part's bit.
            If (_spec.bdLongBars And longBit) <> 0 Then
                Return grpStyle Or CUInt(Bars.BGNB_LONGBARS)
            End If
            Return grpStyle
        End Function

        ''' <summary>
        ''' Appends one group at the running position. A data char holds its character as its
        ''' code, so a copy gets the stripe count. Nothing means no bars.
        ''' </summary>
        Private Sub AddGroup(ByVal cd As CharDef, ByVal grpStyle As UInteger, ByVal gap As Integer, ByVal isData As Boolean)
            If cd Is Nothing Then Return
            Dim copy As New CharDef()
            copy.CopyFrom(cd)
            If isData Then copy._BCSETNUMSTRIPE(_spec.bdCharBitNum)
            Dim width As Integer = 0
            For k As Integer = 0 To copy.BCGETNUMSTRIPE() - 1
                Dim stripe As UInt32 = copy.BCGETSTRIPE(k)
                ' When style bit 65536 is set every stripe takes width index 0; otherwise the
                ' stripe gives its own width index.
                Dim wthInd As Integer = If((_spec.bdStyle And 65536UI) <> 0UI, 0, CharDef.BCSTRIPEWTHIND(stripe))
                If CharDef.BCSTRIPEISBAR(stripe) Then
                    ' The width sums bar and space extents: a bar of index 0 with bdBarExt(0)=1
                    ' and a space of index 1 with bdSpaceExt(1)=3 give 4 modules.
                    width += _spec.bdBarExt(wthInd)
                Else
                    width += _spec.bdSpaceExt(wthInd)
                End If
            Next
            _groups.Add(New Bars(copy, _pos, width, grpStyle))
            _pos += width + gap
        End Sub

        ''' <summary>
        ''' The module position after the last group.
        ''' </summary>
        Public ReadOnly Property EndOffset() As Integer
            Get
                Return _pos
            End Get
        End Property

        Public Function NextBars(ByVal bars As Bars, ByVal buffer As CharDef) As Boolean
            ' Returns False once every group has been handed out, leaving bars and buffer
            ' untouched.
            If _index >= _groups.Count Then Return False
            Dim grp As Bars = _groups(_index)
            _index += 1
            ' The stored group's stripes are copied into the caller's buffer, and bars is set to
            ' describe that buffer with the group's offset, width and style.
            buffer.CopyFrom(grp.GetCharDef())
            bars.SetAll(buffer, grp.GetOffset(), grp.GetWidth(), grp.GetStyle())
            Return True
        End Function
    End Class
End Namespace

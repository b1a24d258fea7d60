Namespace Web.UI.Barcodes
    ''' <summary>
    ''' One symbol of a spec: its validated text (with check characters), its add-on text and its
    ''' widths and margins. The widths and margins live in the spec instance's own fields, which a
    ''' new symbol gets with each barcode type change.
    ''' </summary>
    Friend Class BarcodeSymbol
        Friend _spec As BarcodeSpec
        ' The text as validated, check characters included.
        Private _text As Char()
        ' How many chars of _text are data; the rest are check characters.
        Private _dataLen As Integer
        Private _addOnText As Char()

        Public Sub New(ByVal spec As BarcodeSpec)
            _spec = spec
            SetText(DefaultText().ToCharArray())
            If _spec.bdTextLen2 > 0 Then
                SetAddOnText("12345".Substring(0, _spec.bdTextLen2).ToCharArray())
            End If
        End Sub

        ''' <summary>
        ''' A valid text for the type, loaded until the user sets data.
        ''' </summary>
        Private Function DefaultText() As String
            Select Case _spec.bdType
                Case BarcodeType.CODABAR
                    Return "A123456B"
                Case BarcodeType.POSTNET
                    Return "12345"
                Case BarcodeType.UPCE, BarcodeType.UPCE_2, BarcodeType.UPCE_5
                    Return "0123456"
            End Select
            If _spec.bdTextLen > 0 Then
                Dim n As Integer = _spec.bdTextLen
                If (_spec.bdStyle And BarcodeSpec.BCS_CHECKCHAR) <> 0 Then n -= 1
                Return "1234567890123".Substring(0, n)
            End If
            Return "123456"
        End Function

#Region " Text "

        ''' <summary>
        ''' actual = True gives the data alone. False gives the full text; check characters of a
        ''' type that hides them carry bit &amp;H80.
        ''' </summary>
        Public Function GetText(ByVal actual As Boolean) As Char()
            If _text Is Nothing Then Return Nothing
            If actual Then
                Dim data As Char() = New Char(_dataLen - 1) {}
                Array.Copy(_text, data, _dataLen)
                Return data
            End If
            Dim full As Char() = CType(_text.Clone(), Char())
            If (_spec.bdStyle And BarcodeSpec.BCS_HIDECHECKCHAR) <> 0 Then
                For i As Integer = _dataLen To full.Length - 1
                    full(i) = ChrW(AscW(full(i)) Or &H80)
                Next
            End If
            Return full
        End Function

        Friend Function GetFullText() As Char()
            Return CType(_text.Clone(), Char())
        End Function

        ''' <summary>
        ''' Validates through the spec; on failure the old text stays.
        ''' </summary>
        Public Function SetText(ByVal text As Char()) As Boolean
            If text Is Nothing Then Return False
            Dim buf As Char() = _spec.ValidateData(text, text.Length)
            If buf Is Nothing Then Return False
            _text = buf
            If (_spec.bdStyle And BarcodeSpec.BCS_FIXEDLENGTH) <> 0 AndAlso (_spec.bdStyle And BarcodeSpec.BCS_CHECKCHAR) <> 0 Then
                _dataLen = _spec.bdTextLen - 1
            Else
                _dataLen = Math.Min(text.Length, buf.Length)
            End If
            Return True
        End Function

        Public Function GetAddOnText(ByVal actual As Boolean) As Char()
            If _addOnText Is Nothing Then Return Nothing
            Return CType(_addOnText.Clone(), Char())
        End Function

        ''' <summary>
        ''' The add-on takes exactly bdTextLen2 digits.
        ''' </summary>
        Public Function SetAddOnText(ByVal text As Char()) As Boolean
            If text Is Nothing OrElse _spec.bdTextLen2 = 0 OrElse text.Length <> _spec.bdTextLen2 Then Return False
            For Each c As Char In text
                If c < "0"c OrElse c > "9"c Then Return False
            Next
            _addOnText = CType(text.Clone(), Char())
            Return True
        End Function

        ''' <summary>
        ''' The check characters, or Nothing when the type has none.
        ''' </summary>
        Public Function GetCheckchars() As Char()
            If _text Is Nothing OrElse _text.Length <= _dataLen Then Return Nothing
            Dim ck As Char() = New Char(_text.Length - _dataLen - 1) {}
            Array.Copy(_text, _dataLen, ck, 0, ck.Length)
            Return ck
        End Function

#End Region

#Region " Layout "

        Public Function GetInterCharExt() As Integer
            Return _spec.bdInterCharExt
        End Function

        Public Sub SetInterCharExt(ByVal ext As Integer)
            _spec.bdInterCharExt = CByte(ext)
        End Sub

        Public Function GetStyle() As UInt32
            Return _spec.bdStyle
        End Function

        Public Sub GetBarExts(ByVal exts As Integer(), ByVal n As Integer)
            For i As Integer = 0 To n - 1
                exts(i) = If(i < _spec.bdBarExt.Length, CInt(_spec.bdBarExt(i)), 0)
            Next
        End Sub

        Public Sub GetSpaceExts(ByVal exts As Integer(), ByVal n As Integer)
            For i As Integer = 0 To n - 1
                exts(i) = If(i < _spec.bdSpaceExt.Length, CInt(_spec.bdSpaceExt(i)), 0)
            Next
        End Sub

        Public Sub SetBarExt(ByVal index As Integer, ByVal ext As Integer)
            _spec.bdBarExt(index) = CByte(ext)
        End Sub

        Public Sub SetSpaceExt(ByVal index As Integer, ByVal ext As Integer)
            _spec.bdSpaceExt(index) = CByte(ext)
        End Sub

        Public Function GetMargin(ByVal area As BarcodeClearArea) As Integer
            Select Case area
                Case BarcodeClearArea.Left : Return _spec.bdLeftMargin
                Case BarcodeClearArea.Top : Return _spec.bdTopMargin
                Case BarcodeClearArea.Right : Return _spec.bdRightMargin
                Case BarcodeClearArea.Bottom : Return _spec.bdBottomMargin
                Case BarcodeClearArea.Middle : Return _spec.bdCentralMargin
            End Select
            Return 0
        End Function

        Public Sub SetMargin(ByVal area As BarcodeClearArea, ByVal margin As Integer)
            Select Case area
                Case BarcodeClearArea.Left : _spec.bdLeftMargin = CByte(margin)
                Case BarcodeClearArea.Top : _spec.bdTopMargin = CByte(margin)
                Case BarcodeClearArea.Right : _spec.bdRightMargin = CByte(margin)
                Case BarcodeClearArea.Bottom : _spec.bdBottomMargin = CByte(margin)
                Case BarcodeClearArea.Middle : _spec.bdCentralMargin = CByte(margin)
            End Select
        End Sub

        Public Function EnumerateBars() As BarCharEnumerator
            Return New BarCharEnumerator(Me)
        End Function

        ''' <summary>
        ''' All modules of the symbol: margins, characters, gaps, central margin and add-on.
        ''' </summary>
        Public Function GetModuleNum() As Integer
            Return EnumerateBars().EndOffset + _spec.bdRightMargin
        End Function

#End Region

    End Class
End Namespace

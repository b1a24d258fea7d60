' Turns a barcode symbol's per-character stripe definitions into a sequence of Bar objects, one
' for each run of adjacent bar stripes, with offset and width multiplied by the module width.
' MoveNext pulls one bar group at a time from the symbol's enumerator through NextBars and walks
' its stripes from the highest index down to zero. It returns as soon as a bar run closes.
' _iBarInd and _nmWth keep the position inside the current group between calls, so one group can
' yield several bars. Current is valid only after MoveNext has returned True.
Namespace Web.UI.Barcodes
    Public Class BarEnumerator
        Implements IEnumerator
        Private _anmBarWidth As Integer()
        Private _anmSpaceWidth As Integer()
        Private _bars As Bars
        Private _bcenum As BarCharEnumerator
        Private _bEnumStart As Boolean
        Private _charDefBuffer As CharDef
        Private _current As Bar
        Private _currentValid As Boolean
        ''' <summary>
        ''' Index of the next stripe to examine in the current group; stripes are walked downward,
        ''' and -1 means the group is used up and the next MoveNext must fetch another.
        ''' </summary>
        Private _iBarInd As Integer
        Private _iModuleWidth As Integer
        Private _more As Boolean
        ''' <summary>
        ''' Running extent in module units from the start of the current group to the end of the
        ''' last stripe examined; reset to 0 for every new group.
        ''' </summary>
        Private _nmWth As Integer
        Private _symbol As BarcodeSymbol
        Friend Sub New(ByVal bcode As Barcode, ByVal iModuleWidth As Integer)
            _symbol = bcode._symbol
            _iModuleWidth = iModuleWidth
            _more = False
            _bEnumStart = True
            _bars = New Bars()
            _charDefBuffer = New CharDef()
            _bcenum = _symbol.EnumerateBars()
            _anmBarWidth = New Integer(4) {}
            _anmSpaceWidth = New Integer(4) {}
            _symbol.GetBarExts(_anmBarWidth, 5)
            _symbol.GetSpaceExts(_anmSpaceWidth, 5)
            _currentValid = False
        End Sub 'New
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Dim numStripes As Integer
            Dim bcType As BarcodeType = _symbol._spec.bdType
            Dim style As UInt32 = _symbol.GetStyle()
            If _bEnumStart Then
                _bEnumStart = False
                _more = _bcenum.NextBars(_bars, _charDefBuffer)
                numStripes = _bars.GetCharDef().BCGETNUMSTRIPE()
                _iBarInd = numStripes - 1
                _nmWth = 0
            Else
                If Not _more Then
                    _currentValid = False
                    Return False
                End If
                If _iBarInd = -1 Then
                    _more = _bcenum.NextBars(_bars, _charDefBuffer)
                    If Not _more Then
                        _currentValid = False
                        Return False
                    End If
                    numStripes = _bars.GetCharDef().BCGETNUMSTRIPE()
                    _iBarInd = numStripes - 1
                    _nmWth = 0
                End If
            End If
            Do While True
                Dim wthInd As Integer = 0
                Dim startWth As Integer = -1
                Dim barWth As Integer = 0
                ' Adjacent bar stripes merge into one Bar: startWth marks where the run began, and
                ' the run closes at the next space or at stripe 0. Example: stripes 2 (bar, width
                ' 1), 1 (space, width 1) and 0 (bar, width 3) give a Bar at offset 0 with width 1,
                ' then on the next call startWth 2 and a Bar at offset 2 with width 3.
                For stripeInd As Integer = _iBarInd To 0 Step -1
                    Dim stripe As UInt32 = _bars.GetCharDef().BCGETSTRIPE(stripeInd)
                    If CharDef.BCSTRIPEISBAR(stripe) Then
                        wthInd = CharDef.BCSTRIPEWTHIND(stripe)
                        If startWth = -1 Then
                            startWth = _nmWth
                        End If
                        ' Style bit 65536 gives every bar and space the index-0 width; the
                        ' stripe's own width index stays in wthInd and is reused below to pick the
                        ' bar's style.
                        If (style And 65536UI) <> 0UI Then
                            _nmWth += _anmBarWidth(0)
                        Else
                            _nmWth += _anmBarWidth(wthInd)
                        End If
                        If stripeInd = 0 Then
                            barWth = _nmWth - startWth
                        End If
                    Else
                        If startWth <> -1 Then
                            barWth = _nmWth - startWth
                        End If
                        If (style And 65536UI) <> 0UI Then
                            _nmWth += _anmSpaceWidth(0)
                        Else
                            _nmWth += _anmSpaceWidth(CharDef.BCSTRIPEWTHIND(stripe))
                        End If
                    End If
                    If barWth > 0 Then
                        Dim barStyle As UInt32 = _bars.GetStyle()
                        If (style And 65536UI) <> 0UI Then
                            ' Under that style bit the width index selects a bar style instead of
                            ' a width: POSTNET and PLANET mark index 1 as long, and ROYALMAIL maps
                            ' 1, 2 and 3 to lower, higher and long.
                            If bcType = BarcodeType.POSTNET OrElse bcType = BarcodeType.PLANET Then
                                If wthInd = 1 Then
                                    barStyle = barStyle Or 16UI
                                End If
                            ElseIf bcType = BarcodeType.ROYALMAIL Then
                                If wthInd = 1 Then
                                    barStyle = barStyle Or 32UI
                                ElseIf wthInd = 2 Then
                                    barStyle = barStyle Or 64UI
                                ElseIf wthInd = 3 Then
                                    barStyle = barStyle Or 16UI
                                End If
                            End If
                        End If
                        Dim styles As BarcodeBarStyles = CType(0, BarcodeBarStyles)
                        If (barStyle And 8UI) <> 0UI Then
                            styles = styles Or BarcodeBarStyles.AddOnBar
                        End If
                        If (barStyle And 16UI) <> 0UI Then
                            styles = styles Or BarcodeBarStyles.LongBar
                        End If
                        If (barStyle And 32UI) <> 0UI Then
                            styles = styles Or BarcodeBarStyles.LowerBar
                        End If
                        If (barStyle And 64UI) <> 0UI Then
                            styles = styles Or BarcodeBarStyles.HigherBar
                        End If
                        _current = New Bar((_bars.GetOffset() + startWth) * _iModuleWidth, barWth * _iModuleWidth, styles)
                        ' Resumes after the stripe that closed the run; if that stripe was a
                        ' space, its width is already in _nmWth, so skipping it keeps later
                        ' offsets right.
                        _iBarInd = stripeInd - 1
                        _currentValid = True
                        Return True
                    End If
                Next stripeInd
                ' The rest of the group held no bar run to close, for example only trailing
                ' spaces, so move straight on to the next group.
                _more = _bcenum.NextBars(_bars, _charDefBuffer)
                If Not _more Then
                    _currentValid = False
                    Return False
                End If
                numStripes = _bars.GetCharDef().BCGETNUMSTRIPE()
                _iBarInd = numStripes - 1
                _nmWth = 0
            Loop
        End Function 'MoveNext
        Public Sub Reset() Implements IEnumerator.Reset
            ' A fresh enumerator and the start flag make the next MoveNext reload the first group,
            ' which rebuilds the other position fields.
            _bcenum = _symbol.EnumerateBars()
            _bEnumStart = True
            _currentValid = False
        End Sub 'Reset
        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                ' Throws before the first successful MoveNext, after MoveNext has returned False,
                ' and after Reset.
                If Not _currentValid Then
                    Throw New InvalidOperationException()
                End If
                Return _current
            End Get
        End Property
    End Class 'BarEnumerator
End Namespace

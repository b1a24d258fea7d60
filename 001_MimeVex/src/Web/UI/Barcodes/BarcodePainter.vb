' Lays out and paints a barcode on a Graphics surface inside a requested rectangle. Draw runs
' DrawInit, CalcActualRect, PrepareDC and CalcPositions in that order, then DrawBars fills the
' bars and DrawTexts or DrawTextOnly writes the captions. DrawInit and CalcPositions normalise and
' extend the flags, CalcActualRect snaps the rectangle so each module covers whole device pixels,
' PrepareDC picks fonts and metrics, and CalcPositions turns them into gaps measured inward from
' the bar area's top and bottom. These steps share state only through fields, and DrawTexts places
' digit groups using the bar-run bounds that DrawBars records. When drawing ends, the measured
' rectangles go back to the Barcode and the brushes and fonts made here are disposed, so one
' instance serves one Draw call.
#Region " Imports "

Imports System.Drawing
Imports System.Drawing.Drawing2D

#End Region

Namespace Web.UI.Barcodes
    ''' <summary>
    ''' Single-use painter: the constructor stores the target and colours, Draw does all the work,
    ''' and Draw disposes the brushes the constructor created.
    ''' </summary>
    Friend Class BarcodePainter

#Region " Private members "

        ''' <summary>
        ''' Barcode being painted; its symbol, type, captions and bar enumerator are read, and its
        ''' actual-rectangle setters receive the results.
        ''' </summary>
        Private _barcode As Barcode
        Private _bCopyrightTextAbove As Boolean
        ''' <summary>
        ''' Background brush, or Nothing when no background is to be painted; DrawBars checks for
        ''' Nothing before filling.
        ''' </summary>
        Private _brushBack As Brush
        Private _brushText As Brush
        Private _clrBack As Color
        Private _clrText As Color
        Private _copyrightText As String
        Private _flags As BarcodeDrawFlags
        ''' <summary>
        ''' Metrics of _fontNormal from GetFontMetric; CalcPositions builds its text-band heights
        ''' from them.
        ''' </summary>
        Private _fm As FontMetric
        Private _fmCopyright As FontMetric
        Private _fmUPCSmall As FontMetric
        Private _fontCopyright As Font
        Private _ffCopyright As FontFamily
        Private _fontNormal As Font
        ''' <summary>
        ''' The Barcode's own font; Draw disposes _fontNormal only when it is a separate font made
        ''' from this one.
        ''' </summary>
        Private _fontOld As Font
        Private _g As Graphics
        ''' <summary>
        ''' Gap fields hold distances in world units measured inward from the top or bottom edge of
        ''' _vrcActualRect2; the ForText variants mark where a text band begins, and the others mark
        ''' where the bars stop.
        ''' </summary>
        Private _iAddonBottomGap As Single
        Private _iAddonBottomGapForText As Single
        Private _iAddonTopGap As Single
        Private _iAddonTopGapForText As Single
        Private _iBottomGapForText As Single
        Private _iCopyrightTextGap As Single
        Private _iLongBarBottomGap As Single
        ''' <summary>
        ''' Module count of the whole symbol, from the Barcode in DrawInit; CalcActualRect divides
        ''' the pixel width by it.
        ''' </summary>
        Private _iModuleNum As Integer
        ''' <summary>
        ''' First entry of the Barcode's bar-type widths; CalcPositions and DrawTexts multiply
        ''' symbol margins by it before scaling them to world units.
        ''' </summary>
        Private _iRef As Integer
        Private _iShortBarBottomGap As Single
        Private _iTopGap As Single
        Private _iTopGapForText As Single
        ''' <summary>
        ''' Run bounds use -1 as "not yet seen" while DrawBars walks the bars in module units; at
        ''' the end of DrawBars they are converted to world x coordinates for DrawTexts.
        ''' </summary>
        Private _nAddOnEnd As Single
        Private _nAddOnStart As Single
        Private _nLongBarEnd1 As Single
        Private _nLongBarEnd2 As Single
        Private _nLongBarEnd3 As Single
        Private _nLongBarStart1 As Single
        Private _nLongBarStart2 As Single
        Private _nLongBarStart3 As Single
        Private _nMainBarEnd As Single
        Private _nMainBarStart As Single
        Private _nShortBarEnd1 As Single
        Private _nShortBarEnd2 As Single
        Private _nShortBarStart1 As Single
        Private _nShortBarStart2 As Single
        Private _random As Random
        Private _rectOrig As RectangleF
        Private _UPCSmallFont As Font
        Private _vrcActualRect As RectangleF
        Private _vrcActualRect2 As RectangleF
        ''' <summary>
        ''' Scale pair: a length of n modules becomes n * _vxUPM / _vxd world units (likewise for
        ''' y); when pixel aligned, _vxd is 1 and _vxUPM is the world width of one module.
        ''' </summary>
        Private _vxd As Single
        Private _vxUPM As Single
        Private _vyd As Single
        Private _vyUPM As Single

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Converts an integer Rectangle to RectangleF and defers to the main constructor.
        ''' </summary>
        Public Sub New(ByVal barcode As Barcode, ByVal g As Graphics, ByVal rectOrig As Rectangle, ByVal flags As BarcodeDrawFlags, ByVal font As Font, ByVal foreColor As Color, ByVal backColor As Color)
            Me.New(barcode, g, New RectangleF(rectOrig.Location, rectOrig.Size), flags, font, foreColor, backColor)
        End Sub

        Public Sub New(ByVal barcode As Barcode, ByVal g As Graphics, ByVal rectOrig As RectangleF, ByVal flags As BarcodeDrawFlags, ByVal font As Font, ByVal foreColor As Color, ByVal backColor As Color)
            MyBase.New()
            _barcode = barcode
            _g = g
            _rectOrig = rectOrig
            _flags = flags
            _clrBack = backColor
            _clrText = foreColor
            _brushText = New SolidBrush(_clrText)
            ' No background brush is made when only measuring or when the caller paints the
            ' background, so the later Nothing check in DrawBars skips the fill.
            If ((_flags And BarcodeDrawFlags.CalculateSizeOnly) <> 0) OrElse ((_flags And BarcodeDrawFlags.NoDrawBackground) <> 0) Then
                _brushBack = Nothing
            Else
                ' Color.Empty also means "no background", which leaves the area transparent
                ' instead of filling it with an unset colour.
                _brushBack = If(_clrBack = Color.Empty, Nothing, New SolidBrush(_clrBack))
            End If
            _copyrightText = _barcode.CopyrightText
            If String.IsNullOrEmpty(_copyrightText) Then _copyrightText = Nothing
            If _copyrightText IsNot Nothing Then
                _random = New Random
            Else
                _random = Nothing
            End If
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Works out the rectangle the bars really occupy and the scale from modules to world
        ''' units. Unless NotPixelAligned is set, it maps the corners to device pixels, shrinks the
        ''' top edge to a whole multiple of the module count, optionally scales the height, shifts
        ''' for Right/Center and Bottom/Middle alignment, and maps the corners back to world
        ''' coordinates.
        ''' </summary>
        Private Sub CalcActualRect()
            Dim alignedPixels As Integer
            Dim pixelDelta As Integer
            Dim rect As RectangleF
            ' Unaligned path: the scale is kept as the fraction width/module count, so a 190-wide
            ' rectangle with 95 modules gives 2 world units per module without any rounding.
            If ((_flags And BarcodeDrawFlags.NotPixelAligned) <> 0) Then
                rect = New RectangleF(_rectOrig.Location, _rectOrig.Size)
                _vxUPM = rect.Width
                _vxd = _iModuleNum
                _vyUPM = _vxUPM
                _vyd = _vxd
                _vrcActualRect = New RectangleF(rect.Location, rect.Size)
                _vrcActualRect2 = New RectangleF(_vrcActualRect.Location, _vrcActualRect.Size)
            Else
                rect = New RectangleF(_rectOrig.Location, _rectOrig.Size)
                ' Corners in order top-left, top-right, bottom-right, bottom-left; the indices 0
                ' to 3 below rely on this order.
                Dim r4Orig As PointF() = {New PointF(rect.Left, rect.Top), New PointF(rect.Right, rect.Top), New PointF(rect.Right, rect.Bottom), New PointF(rect.Left, rect.Bottom)}
                Dim pts As PointF() = r4Orig
                ' Device space is used so alignment works in whole pixels even when the world
                ' transform scales or rotates.
                _g.TransformPoints(CoordinateSpace.Device, CoordinateSpace.World, pts)
                For i As Integer = 0 To 3
                    ' Fix(v + 0.5) rounds to the nearest whole pixel for non-negative values; the
                    ' same idiom is used for every corner adjustment below.
                    pts(i).X = Fix(pts(i).X + 0.5F)
                    pts(i).Y = Fix(pts(i).Y + 0.5F)
                Next i
                ' Snapshot of the rounded corners before snapping, used below to measure how far
                ' the alignment shifts must move the result.
                Dim origPts As PointF() = pts.Clone
                ' Chooses the axis along which the top edge mostly runs, so a rotation by about 90
                ' degrees is measured in Y rather than X.
                If Math.Abs(pts(1).X - pts(0).X) >= Math.Abs(pts(1).Y - pts(0).Y) Then
                    Dim pixels As Integer = CInt(Fix(pts(1).X - pts(0).X + 0.5F))
                    pixelDelta = pixels
                    ' Whole pixels per module, truncated: 230 pixels for 95 modules gives 2, so
                    ' alignedPixels becomes 190 and the barcode is 40 pixels narrower than asked.
                    Dim modules As Integer = pixelDelta \ _iModuleNum
                    ' Fewer pixels than modules would give 0 pixels per module; it is forced to 1
                    ' (or -1 for a mirrored edge), so 50 pixels with 95 modules still draws 95
                    ' pixels wide.
                    If modules = 0 Then
                        modules = If(pixelDelta >= 0, 1, -1)
                    End If
                    alignedPixels = _iModuleNum * modules
                    ' Slope of the top edge per pixel along the main axis, so shortening the edge
                    ' keeps its direction under a slight rotation; zero width gives slope 0
                    ' instead of dividing by zero.
                    Dim ySlop As Single = If(pixels = 0, 0, (pts(1).Y - pts(0).Y) / pixels)
                    pts(1).Y = Fix(pts(0).Y + alignedPixels * ySlop + 0.5F)
                    pts(1).X = Fix(pts(0).X + alignedPixels + 0.5F)
                    ' The bottom-right corner moves by the same vector from bottom-left as
                    ' top-right does from top-left, keeping the shape a parallelogram.
                    pts(2).Y = Fix(pts(3).Y + alignedPixels * ySlop + 0.5F)
                    pts(2).X = Fix(pts(3).X + alignedPixels + 0.5F)
                    ' Keeps the aspect ratio by scaling the left and right edges by
                    ' aligned/original width: shrinking 230 to 190 pixels turns a 100-pixel height
                    ' into about 83.
                    If ((_flags And BarcodeDrawFlags.RetainAspectRatio) <> 0) Then
                        Dim xSlop As Single = If(pixels = 0, 0, (pts(1).X - pts(0).X) / pixels)
                        pts(2).X = Fix(pts(1).X + (pts(2).X - pts(1).X) * xSlop + 0.5F)
                        pts(2).Y = Fix(pts(1).Y + (pts(2).Y - pts(1).Y) * xSlop + 0.5F)
                        pts(3).X = Fix(pts(0).X + (pts(3).X - pts(0).X) * xSlop + 0.5F)
                        pts(3).Y = Fix(pts(0).Y + (pts(3).Y - pts(0).Y) * xSlop + 0.5F)
                    End If
                Else
                    Dim pixels As Integer = CInt(Fix(pts(1).Y - pts(0).Y + 0.5F))
                    pixelDelta = CInt(Fix(pts(1).Y - pts(0).Y + 0.5F))
                    Dim modules As Integer = pixelDelta \ _iModuleNum
                    If modules = 0 Then
                        modules = If(pixelDelta >= 0, 1, -1)
                    End If
                    alignedPixels = _iModuleNum * modules
                    Dim xSlop As Single = If(pixels = 0, 0, (pts(1).X - pts(0).X) / pixels)
                    pts(1).X = Fix(pts(0).X + alignedPixels * xSlop + 0.5F)
                    pts(1).Y = Fix(pts(0).Y + alignedPixels + 0.5F)
                    pts(2).X = Fix(pts(3).X + alignedPixels * xSlop + 0.5F)
                    pts(2).Y = Fix(pts(3).Y + alignedPixels + 0.5F)
                    If ((_flags And BarcodeDrawFlags.RetainAspectRatio) <> 0) Then
                        Dim ySlop As Single = If(pixels = 0, 0, (pts(1).Y - pts(0).Y) / pixels)
                        pts(2).X = Fix(pts(1).X + (pts(2).X - pts(1).X) * ySlop + 0.5F)
                        pts(2).Y = Fix(pts(1).Y + (pts(2).Y - pts(1).Y) * ySlop + 0.5F)
                        pts(3).X = Fix(pts(0).X + (pts(3).X - pts(0).X) * ySlop + 0.5F)
                        pts(3).Y = Fix(pts(0).Y + (pts(3).Y - pts(0).Y) * ySlop + 0.5F)
                    End If
                End If
                ' Left alignment needs no shift because snapping keeps the top-left corner fixed.
                Dim dx As Integer = 0
                Dim dy As Integer = 0
                ' Right moves the top-right corner back to where it was; with 230 snapped to 190,
                ' dx is 40. Center moves half that, so dx is 20.
                If ((_flags And BarcodeDrawFlags.Right) <> 0) Then
                    dx = CInt(Fix(origPts(1).X - pts(1).X + 0.5F))
                    dy = CInt(Fix(origPts(1).Y - pts(1).Y + 0.5F))
                ElseIf ((_flags And BarcodeDrawFlags.Center) <> 0) Then
                    dx = CInt(Fix((origPts(1).X - pts(1).X) / 2.0F + 0.5F))
                    dy = CInt(Fix((origPts(1).Y - pts(1).Y) / 2.0F + 0.5F))
                End If
                If dx <> 0 OrElse dy <> 0 Then
                    For i As Integer = 0 To 3
                        pts(i).X = Fix(pts(i).X + dx + 0.5F)
                        pts(i).Y = Fix(pts(i).Y + dy + 0.5F)
                    Next i
                End If
                ' Only with RetainAspectRatio does the height shrink, so only then can the bottom
                ' edge be re-aligned to the original bottom (Bottom) or halfway (Middle).
                If ((_flags And BarcodeDrawFlags.RetainAspectRatio) <> 0) AndAlso (((_flags And BarcodeDrawFlags.Bottom) <> 0) OrElse ((_flags And BarcodeDrawFlags.Middle) <> 0)) Then
                    If ((_flags And BarcodeDrawFlags.Right) <> 0) Then
                        dx = CInt(Fix(origPts(2).X - pts(2).X + 0.5F))
                        dy = CInt(Fix(origPts(2).Y - pts(2).Y + 0.5F))
                    ElseIf ((_flags And BarcodeDrawFlags.Center) <> 0) Then
                        ' Center compares the midpoints of the original and new bottom edges.
                        dx = CInt(Fix((origPts(2).X + origPts(3).X) / 2.0F - (pts(2).X + pts(3).X) / 2.0F + 0.5F))
                        dy = CInt(Fix((origPts(2).Y + origPts(3).Y) / 2.0F - (pts(2).Y + pts(3).Y) / 2.0F + 0.5F))
                    Else
                        dx = CInt(Fix(origPts(3).X - pts(3).X + 0.5F))
                        dy = CInt(Fix(origPts(3).Y - pts(3).Y + 0.5F))
                    End If
                    If ((_flags And BarcodeDrawFlags.Middle) <> 0) Then
                        ' Middle halves the shift; integer division truncates, so an odd 17-pixel
                        ' gap moves 8.
                        dx \= 2
                        dy \= 2
                    End If
                    If dx <> 0 OrElse dy <> 0 Then
                        For i As Integer = 0 To 3
                            pts(i).X = Fix(pts(i).X + dx + 0.5F)
                            pts(i).Y = Fix(pts(i).Y + dy + 0.5F)
                        Next i
                    End If
                End If
                ' Back to world space so all later drawing uses the caller's coordinate system.
                _g.TransformPoints(CoordinateSpace.World, CoordinateSpace.Device, pts)
                ' World width per module; _vxd becomes 1 because the division has already been
                ' done here.
                _vxUPM = (pts(2).X - pts(0).X) / _iModuleNum
                _vxd = 1
                _vyUPM = _vxUPM
                _vyd = 1
                rect = New RectangleF(pts(0).X, pts(0).Y, pts(2).X - pts(0).X, pts(2).Y - pts(0).Y)
                _vrcActualRect = New RectangleF(rect.Location, rect.Size)
                _vrcActualRect2 = New RectangleF(_vrcActualRect.Location, _vrcActualRect.Size)
            End If
        End Sub

        ''' <summary>
        ''' Converts the symbol's top and bottom margins to world units and derives every vertical
        ''' gap from them and the font metrics, depending on whether main and add-on captions are
        ''' hidden, on top or at the bottom. When neither place is requested it picks bottom for
        ''' main text and top for add-on text and records that choice in _flags, and DrawTexts reads
        ''' those flags.
        ''' </summary>
        Private Sub CalcPositions()
            Dim symbol As BarcodeSymbol = _barcode._symbol
            Dim style As UInt32 = symbol.GetStyle
            ' Margins come in multiples of _iRef and are scaled like x lengths: margin 10, _iRef
            ' 1, _vyUPM 2 and _vyd 1 give 20 world units.
            Dim iTopMargin As Single = symbol.GetMargin(BarcodeClearArea.Top) * _iRef
            Dim iBottomMargin As Single = symbol.GetMargin(BarcodeClearArea.Bottom) * _iRef
            iTopMargin = (iTopMargin * _vyUPM) / _vyd
            iBottomMargin = (iBottomMargin * _vyUPM) / _vyd
            ' With style bit 2048 and no UniBarHeight, long and short bars get different bottom
            ' gaps so that digits can sit under the short bars; otherwise all main bars share one
            ' bottom gap.
            If (style And 2048UI) <> 0 AndAlso (_flags And BarcodeDrawFlags.UniBarHeight) = 0 Then
                If (_flags And BarcodeDrawFlags.HideMainText) <> 0 Then
                    _iLongBarBottomGap = iBottomMargin
                    ' Hidden main text still shortens short bars by about half a text line,
                    ' keeping long bars visibly longer.
                    _iShortBarBottomGap = iBottomMargin + (_fm.tmHeight + _fm.InternalLeading - _fm.CellDescent) / 2
                    _iTopGap = iTopMargin
                    If (_flags And BarcodeDrawFlags.HideAddOnText) <> 0 Then
                        _iAddonBottomGap = _iLongBarBottomGap
                        _iAddonTopGap = _iTopGap
                    Else
                        If (_flags And BarcodeDrawFlags.AddOnTextAtBottom) <> 0 Then
                            _iAddonBottomGapForText = _iLongBarBottomGap
                            ' A text band is one font height less _raiseBottomTextBy; the add-on
                            ' bars stop above it.
                            _iAddonBottomGap = _iLongBarBottomGap + _fm.tmHeight - _barcode._raiseBottomTextBy
                            _iAddonTopGap = _iTopGap
                        Else
                            _flags = _flags Or BarcodeDrawFlags.AddOnTextAtTop
                            _iAddonTopGapForText = _iTopGap
                            _iAddonTopGap = _iAddonTopGapForText + _fm.tmHeight - _barcode._lowerTopTextBy
                            _iAddonBottomGap = _iLongBarBottomGap
                        End If
                    End If
                ElseIf (_flags And BarcodeDrawFlags.MainTextAtTop) <> 0 Then
                    _iTopGapForText = iTopMargin
                    _iTopGap = _iTopGapForText + _fm.tmHeight - _barcode._lowerTopTextBy
                    _iLongBarBottomGap = iBottomMargin
                    ' With text at the top, short bars stop slightly above the bottom margin so
                    ' long bars still extend below them.
                    _iShortBarBottomGap = _iLongBarBottomGap + _fm.InternalLeading + _fm.CellAscent / 2
                    If (_flags And BarcodeDrawFlags.HideAddOnText) <> 0 Then
                        _iAddonBottomGap = _iLongBarBottomGap
                        _iAddonTopGap = _iTopGap
                    Else
                        If (_flags And BarcodeDrawFlags.AddOnTextAtBottom) <> 0 Then
                            _iAddonBottomGapForText = _iLongBarBottomGap
                            _iAddonBottomGap = _iAddonBottomGapForText + _fm.tmHeight - _barcode._raiseBottomTextBy
                            _iAddonTopGap = _iTopGap
                        Else
                            _flags = _flags Or BarcodeDrawFlags.AddOnTextAtTop
                            _iAddonBottomGap = _iLongBarBottomGap
                            _iAddonTopGapForText = _iTopGapForText
                            _iAddonTopGap = _iTopGap
                        End If
                    End If
                Else
                    ' Bottom is the default for main text; the flag is set so DrawTexts places it
                    ' there.
                    _flags = _flags Or BarcodeDrawFlags.MainTextAtBottom
                    _iBottomGapForText = iBottomMargin
                    _iTopGap = iTopMargin
                    ' A custom caption is written as one line under all the bars, so long bars
                    ' stop above it and short bars end even higher.
                    If _barcode._acMsg IsNot Nothing Then
                        _iLongBarBottomGap = _iBottomGapForText + _fm.tmHeight - _barcode._raiseBottomTextBy
                        _iShortBarBottomGap = _iLongBarBottomGap + _fm.CellDescent + _fm.CellAscent / 2
                    Else
                        ' Default captions sit under the short bars only: short bars stop above
                        ' the text band and long bars reach down past it by descent plus half the
                        ' ascent, between the digit groups.
                        _iShortBarBottomGap = _iBottomGapForText + _fm.tmHeight - _barcode._raiseBottomTextBy
                        _iLongBarBottomGap = _iShortBarBottomGap - _fm.CellDescent - _fm.CellAscent / 2
                    End If
                    If (_flags And BarcodeDrawFlags.HideAddOnText) <> 0 Then
                        _iAddonBottomGap = _iLongBarBottomGap
                        _iAddonTopGap = _iTopGap
                    Else
                        If (_flags And BarcodeDrawFlags.AddOnTextAtBottom) <> 0 Then
                            _iAddonBottomGapForText = _iBottomGapForText
                            ' The add-on bars line up with whichever main bars end above the text.
                            If _barcode._acMsg IsNot Nothing Then
                                _iAddonBottomGap = _iLongBarBottomGap
                            Else
                                _iAddonBottomGap = _iShortBarBottomGap
                            End If
                            _iAddonTopGap = _iTopGap
                        Else
                            _flags = _flags Or BarcodeDrawFlags.AddOnTextAtTop
                            _iAddonTopGapForText = _iTopGap
                            _iAddonTopGap = _iAddonTopGapForText + _fm.tmHeight - _barcode._lowerTopTextBy
                            _iAddonBottomGap = _iLongBarBottomGap
                        End If
                    End If
                End If
            ElseIf (_flags And BarcodeDrawFlags.HideMainText) <> 0 Then
                If (_flags And BarcodeDrawFlags.HideAddOnText) <> 0 Then
                    _iAddonBottomGap = iBottomMargin
                    _iAddonTopGap = iTopMargin
                    _iLongBarBottomGap = iBottomMargin
                    _iShortBarBottomGap = iBottomMargin
                    _iTopGap = iTopMargin
                Else
                    If (_flags And BarcodeDrawFlags.AddOnTextAtBottom) <> 0 Then
                        _iAddonBottomGapForText = iBottomMargin
                        _iAddonBottomGap = _iAddonBottomGapForText + _fm.tmHeight - _barcode._raiseBottomTextBy
                        _iAddonTopGap = iTopMargin
                        _iLongBarBottomGap = _iAddonBottomGapForText
                        _iShortBarBottomGap = _iLongBarBottomGap
                        _iTopGap = iTopMargin
                    Else
                        ' Add-on text goes to the top by default; the add-on bars start one text
                        ' band lower and the main bars keep the plain top margin.
                        _flags = _flags Or BarcodeDrawFlags.AddOnTextAtTop
                        _iAddonTopGapForText = iTopMargin
                        _iAddonTopGap = _iAddonTopGapForText + _fm.tmHeight - _barcode._lowerTopTextBy
                        _iAddonBottomGap = iBottomMargin
                        _iLongBarBottomGap = _iAddonBottomGap
                        _iShortBarBottomGap = _iAddonBottomGap
                        _iTopGap = _iAddonTopGapForText
                    End If
                End If
            ElseIf (_flags And BarcodeDrawFlags.MainTextAtTop) <> 0 Then
                If (_flags And BarcodeDrawFlags.HideAddOnText) <> 0 Then
                    _iTopGapForText = iTopMargin
                    _iTopGap = _iTopGapForText + _fm.tmHeight - _barcode._lowerTopTextBy
                    _iLongBarBottomGap = iBottomMargin
                    _iShortBarBottomGap = iBottomMargin
                    _iAddonBottomGap = _iLongBarBottomGap
                    _iAddonTopGap = _iTopGap
                Else
                    If (_flags And BarcodeDrawFlags.AddOnTextAtBottom) <> 0 Then
                        _iAddonBottomGapForText = iBottomMargin
                        _iAddonBottomGap = _iAddonBottomGapForText + _fm.tmHeight - _barcode._raiseBottomTextBy
                        _iTopGapForText = iTopMargin
                        _iTopGap = _iTopGapForText + _fm.tmHeight - _barcode._lowerTopTextBy
                        _iLongBarBottomGap = _iAddonBottomGapForText
                        _iShortBarBottomGap = _iLongBarBottomGap
                        _iAddonTopGap = _iTopGap
                    Else
                        _flags = _flags Or BarcodeDrawFlags.AddOnTextAtTop
                        _iTopGapForText = iTopMargin
                        _iTopGap = _iTopGapForText + _fm.tmHeight - _barcode._lowerTopTextBy
                        _iLongBarBottomGap = iBottomMargin
                        _iShortBarBottomGap = iBottomMargin
                        _iAddonTopGapForText = _iTopGapForText
                        _iAddonTopGap = _iTopGap
                        _iAddonBottomGap = _iLongBarBottomGap
                    End If
                End If
            Else
                ' Main text defaults to the bottom, and every main bar stops above its band.
                _flags = _flags Or BarcodeDrawFlags.MainTextAtBottom
                If (_flags And BarcodeDrawFlags.HideAddOnText) <> 0 Then
                    _iBottomGapForText = iBottomMargin
                    _iLongBarBottomGap = _iBottomGapForText + _fm.tmHeight - _barcode._raiseBottomTextBy
                    _iShortBarBottomGap = _iLongBarBottomGap
                    _iTopGap = iTopMargin
                    _iAddonTopGap = _iTopGap
                    _iAddonBottomGap = _iLongBarBottomGap
                Else
                    If (_flags And BarcodeDrawFlags.AddOnTextAtBottom) <> 0 Then
                        _iBottomGapForText = iBottomMargin
                        _iLongBarBottomGap = _iBottomGapForText + _fm.tmHeight - _barcode._raiseBottomTextBy
                        _iShortBarBottomGap = _iLongBarBottomGap
                        _iTopGap = iTopMargin
                        _iAddonBottomGapForText = _iBottomGapForText
                        _iAddonTopGap = _iTopGap
                        _iAddonBottomGap = _iLongBarBottomGap
                    Else
                        _flags = _flags Or BarcodeDrawFlags.AddOnTextAtTop
                        _iBottomGapForText = iBottomMargin
                        _iLongBarBottomGap = _iBottomGapForText + _fm.tmHeight - _barcode._raiseBottomTextBy
                        _iShortBarBottomGap = _iLongBarBottomGap
                        _iAddonTopGapForText = iTopMargin
                        _iAddonTopGap = _iAddonTopGapForText + _fm.tmHeight - _barcode._lowerTopTextBy
                        _iTopGap = _iAddonTopGapForText
                        _iAddonBottomGap = _iLongBarBottomGap
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs the layout steps in the order their fields depend on: DrawInit sets the module
        ''' count CalcActualRect divides by, CalcActualRect sets the rectangle PrepareDC may shrink,
        ''' PrepareDC sets the metrics CalcPositions uses, and DrawBars records the run bounds
        ''' DrawTexts needs. Pass Nothing for textOnlyString to let DrawTextOnly build text from the
        ''' original data.
        ''' </summary>
        Public Sub Draw(ByVal textOnlyString As String)
            DrawInit()
            CalcActualRect()
            PrepareDC()
            CalcPositions()
            Dim clip As Region = Nothing
            ' The current clip is saved and restored below so clipping to the requested rectangle
            ' does not leak to the caller's Graphics.
            If ((_flags And BarcodeDrawFlags.Clip) <> 0) AndAlso ((_flags And BarcodeDrawFlags.CalculateSizeOnly) = 0) Then
                clip = _g.Clip
                _g.IntersectClip(_rectOrig)
            End If
            ' Bars are walked even when only measuring, because the walk is what produces the
            ' actual rectangles given back to the Barcode.
            DrawBars()
            If ((_flags And BarcodeDrawFlags.CalculateSizeOnly) = 0) AndAlso ((_flags And BarcodeDrawFlags.DrawBackgroundOnly) = 0) Then
                If (_flags And BarcodeDrawFlags.DrawTextOnly) <> 0 Then
                    DrawTextOnly(textOnlyString)
                Else
                    DrawTexts()
                End If
            End If
            If clip IsNot Nothing Then
                _g.Clip = clip
            End If
            DrawEnd()
            ' Fonts are disposed only when they are separate objects made here; the aliases set in
            ' PrepareDC point at _fontNormal or the Barcode's own font.
            If _UPCSmallFont IsNot Nothing AndAlso _UPCSmallFont IsNot _fontNormal Then
                _UPCSmallFont.Dispose()
            End If
            If _fontCopyright IsNot Nothing AndAlso _fontCopyright IsNot _fontNormal Then
                _fontCopyright.Dispose()
            End If
            If _fontNormal IsNot Nothing AndAlso _fontNormal IsNot _fontOld Then
                _fontNormal.Dispose()
            End If
            If _ffCopyright IsNot Nothing Then
                _ffCopyright.Dispose()
                _ffCopyright = Nothing
            End If
            ' The brushes come from the constructor, so after this an instance cannot draw again.
            _brushText.Dispose()
            If _brushBack IsNot Nothing Then
                _brushBack.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Draws chars off to off+len-1 with (x, y) as a reference point read through the align
        ''' bits: horizontally through StringFormat alignment, vertically by shifting the top of the
        ''' text. For example, TA_BASELINE shifts up by the cell ascent so the baseline lands on y,
        ''' and TA_BOTTOM shifts by ascent plus descent.
        ''' </summary>
        Private Shared Sub DrawAlignedChars(ByVal g As Graphics, ByVal text As Char(), ByVal off As Integer, ByVal len As Integer, ByVal x As Single, ByVal y As Single, ByVal font As Font, ByVal fm As FontMetric, ByVal brush As Brush, ByVal align As UInt32)
            Dim dy As Single
            ' Vertical bits are tested in order top, bottom, vcenter, so if several are set the
            ' first one wins; no vertical bit means baseline.
            If (align And BarcodePainter.TA_TOP) <> 0 Then
                dy = 0
            ElseIf (align And BarcodePainter.TA_BOTTOM) <> 0 Then
                dy = -(fm.CellAscent + fm.CellDescent)
            ElseIf (align And BarcodePainter.TA_VCENTER) <> 0 Then
                dy = -(fm.CellAscent + fm.CellDescent) / 2
            Else ' TA_BASELINE
                dy = -fm.CellAscent
            End If
            Dim stringToDraw As String = New String(text, off, len)
            Dim format As New StringFormat(StringFormatFlags.NoWrap)
            If (align And BarcodePainter.TA_RIGHT) <> 0 Then
                format.Alignment = StringAlignment.Far
            ElseIf (align And BarcodePainter.TA_CENTER) <> 0 Then
                format.Alignment = StringAlignment.Center
            Else ' TA_LEFT
                format.Alignment = StringAlignment.Near
            End If
            g.DrawString(stringToDraw, font, brush, x, y + dy, format)
            format.Dispose()
        End Sub

        ''' <summary>
        ''' Paints the background and every bar, taking each bar's top and bottom gaps from its kind
        ''' (add-on, long or short). It also records, in module units, the extent of the main and
        ''' add-on bars, up to three runs of long bars and up to two runs of short bars, then
        ''' converts them to world x and passes the main and add-on rectangles to the Barcode.
        ''' </summary>
        Private Sub DrawBars()
            Dim rect As RectangleF = New RectangleF(0, 0, 0, 0)
            Dim style As UInt32 = _barcode._symbol.GetStyle
            If (_brushBack IsNot Nothing) AndAlso ((_flags And BarcodeDrawFlags.CalculateSizeOnly) = 0) AndAlso ((_flags And BarcodeDrawFlags.NoDrawBackground) = 0) Then
                _g.FillRectangle(_brushBack, _vrcActualRect)
                ' PaintWholeRect also fills the unused margin left by pixel snapping inside the
                ' requested rectangle.
                If ((_flags And BarcodeDrawFlags.PaintWholeRect) <> 0) Then
                    _g.FillRectangle(_brushBack, _rectOrig)
                End If
            End If
            _nMainBarStart = -1
            _nMainBarEnd = -1
            _nAddOnStart = -1
            _nAddOnEnd = -1
            _nLongBarStart1 = -1
            _nLongBarEnd1 = -1
            _nLongBarStart2 = -1
            _nLongBarEnd2 = -1
            _nLongBarStart3 = -1
            _nLongBarEnd3 = -1
            _nShortBarStart1 = -1
            _nShortBarEnd1 = -1
            _nShortBarStart2 = -1
            _nShortBarEnd2 = -1
            Dim iPreXPos As Integer = 0
            Dim iPreXWidth As Integer = 0
            Dim preBarStyle As BarcodeBarStyles = CType(0, BarcodeBarStyles)
            ' Bar positions and widths come in module units; the argument 1 is passed straight to
            ' the Barcode's enumerator.
            Dim be As BarEnumerator = _barcode.EnumerateBars(1)
            While be.MoveNext
                Dim currentBar As Bar = CType(be.Current, Bar)
                Dim xpos As Integer = currentBar.X
                Dim width As Integer = currentBar.Width
                Dim barStyle As BarcodeBarStyles = currentBar.Style
                Dim iTopGapForThisBar As Single
                Dim iBottomGapForThisBar As Single
                If (barStyle And BarcodeBarStyles.AddOnBar) <> 0 Then
                    iTopGapForThisBar = _iAddonTopGap
                    iBottomGapForThisBar = _iAddonBottomGap
                Else
                    If (barStyle And BarcodeBarStyles.LongBar) <> 0 Then
                        iTopGapForThisBar = _iTopGap
                        iBottomGapForThisBar = _iLongBarBottomGap
                    Else
                        iTopGapForThisBar = _iTopGap
                        iBottomGapForThisBar = _iShortBarBottomGap
                    End If
                End If
                ' Module units to world: a bar at module 12 with width 3, _vxUPM 2 and _vxd 1
                ' spans x+24 to x+30.
                rect.X = _vrcActualRect2.X + (xpos * _vxUPM) / _vxd
                rect.Width = (width * _vxUPM) / _vxd
                ' A negative _vyd means the y axis runs the other way, so the gaps are subtracted
                ' instead of added.
                rect.Y = _vrcActualRect2.Y + If(_vyd > 0, iTopGapForThisBar, -iTopGapForThisBar)
                rect.Height = _vrcActualRect2.Y + _vrcActualRect2.Height - If(_vyd > 0, iBottomGapForThisBar, -iBottomGapForThisBar) - rect.Y
                If ((style And 65536UI) <> 0) Then
                    ' POSTNET keeps only the lower 3/7 of non-long bars: a 70-high bar loses its
                    ' top 40 and keeps 30.
                    If _barcode._type = BarcodeType.POSTNET Then
                        ' For POSTNET
                        Dim dy As Single = (rect.Height * 4) / 7
                        If (barStyle And BarcodeBarStyles.LongBar) = 0 Then
                            rect.Y += dy
                            rect.Height -= dy
                        End If
                    ElseIf _barcode._type = BarcodeType.ROYALMAIL Then
                        ' For ROYALMAIL
                        Dim dy As Single = (rect.Height * 8) / 21
                        If (barStyle And BarcodeBarStyles.LongBar) = 0 Then
                            If (barStyle And BarcodeBarStyles.LowerBar) <> 0 Then
                                rect.Y += dy
                                rect.Height -= dy
                            ElseIf (barStyle And BarcodeBarStyles.HigherBar) <> 0 Then
                                rect.Height -= dy
                            Else
                                rect.Y += dy
                                rect.Height -= 2 * dy
                            End If
                        End If
                    End If
                End If
                If _nMainBarStart = -1 Then
                    _nMainBarStart = xpos
                End If
                If (barStyle And BarcodeBarStyles.AddOnBar) = 0 Then
                    _nMainBarEnd = xpos + width
                End If
                If ((barStyle And BarcodeBarStyles.AddOnBar) <> 0) AndAlso _nAddOnStart = -1 Then
                    _nAddOnStart = xpos
                End If
                If (barStyle And BarcodeBarStyles.AddOnBar) <> 0 Then
                    _nAddOnEnd = xpos + width
                End If
                ' A long-to-short switch closes the open long run at the previous bar's right edge
                ' and opens the next short run at that same point.
                If ((preBarStyle And BarcodeBarStyles.LongBar) <> 0) AndAlso ((barStyle And BarcodeBarStyles.LongBar) = 0) Then
                    If (_nLongBarStart1 <> -1) AndAlso (_nLongBarEnd1 = -1) Then
                        _nLongBarEnd1 = iPreXPos + iPreXWidth
                    Else
                        If (_nLongBarStart2 <> -1) AndAlso (_nLongBarEnd2 = -1) Then
                            _nLongBarEnd2 = iPreXPos + iPreXWidth
                        Else
                            If (_nLongBarStart3 <> -1) AndAlso (_nLongBarEnd3 = -1) Then
                                _nLongBarEnd3 = iPreXPos + iPreXWidth
                            End If
                        End If
                    End If
                    If _nShortBarStart1 = -1 Then
                        _nShortBarStart1 = iPreXPos + iPreXWidth
                    Else
                        If _nShortBarStart2 = -1 Then
                            _nShortBarStart2 = iPreXPos + iPreXWidth
                        End If
                    End If
                ElseIf ((preBarStyle And BarcodeBarStyles.LongBar) = 0) AndAlso ((barStyle And BarcodeBarStyles.LongBar) <> 0) Then
                    If (_nShortBarStart1 <> -1) AndAlso (_nShortBarEnd1 = -1) Then
                        _nShortBarEnd1 = iPreXPos + iPreXWidth
                    Else
                        If (_nShortBarStart2 <> -1) AndAlso (_nShortBarEnd2 = -1) Then
                            _nShortBarEnd2 = iPreXPos + iPreXWidth
                        End If
                    End If
                    If _nLongBarStart1 = -1 Then
                        _nLongBarStart1 = iPreXPos + iPreXWidth
                    Else
                        If _nLongBarStart2 = -1 Then
                            _nLongBarStart2 = iPreXPos + iPreXWidth
                        Else
                            If _nLongBarStart3 = -1 Then
                                _nLongBarStart3 = iPreXPos + iPreXWidth
                            End If
                        End If
                    End If
                End If
                preBarStyle = barStyle
                iPreXPos = xpos
                iPreXWidth = width
                ' Bars are filled only in a full drawing pass, and only when the gaps leave a
                ' positive height; otherwise the bar would have zero or negative height.
                If (((_flags And BarcodeDrawFlags.CalculateSizeOnly) = 0) AndAlso ((_flags And BarcodeDrawFlags.DrawTextOnly) = 0)) AndAlso ((_flags And BarcodeDrawFlags.DrawBackgroundOnly) = 0) AndAlso (iTopGapForThisBar + iBottomGapForThisBar < _vrcActualRect2.Height) Then
                    _g.FillRectangle(_brushText, rect)
                End If
            End While
            ' Every bound is converted, including ones left at -1, which then become one module to
            ' the left of the bar area.
            _nMainBarStart = _vrcActualRect2.X + (_nMainBarStart * _vxUPM) / _vxd
            _nMainBarEnd = _vrcActualRect2.X + (_nMainBarEnd * _vxUPM) / _vxd
            _nAddOnStart = _vrcActualRect2.X + (_nAddOnStart * _vxUPM) / _vxd
            _nAddOnEnd = _vrcActualRect2.X + (_nAddOnEnd * _vxUPM) / _vxd
            _nLongBarStart1 = _vrcActualRect2.X + (_nLongBarStart1 * _vxUPM) / _vxd
            _nLongBarEnd1 = _vrcActualRect2.X + (_nLongBarEnd1 * _vxUPM) / _vxd
            _nLongBarStart2 = _vrcActualRect2.X + (_nLongBarStart2 * _vxUPM) / _vxd
            _nLongBarEnd2 = _vrcActualRect2.X + (_nLongBarEnd2 * _vxUPM) / _vxd
            _nLongBarStart3 = _vrcActualRect2.X + (_nLongBarStart3 * _vxUPM) / _vxd
            _nLongBarEnd3 = _vrcActualRect2.X + (_nLongBarEnd3 * _vxUPM) / _vxd
            _nShortBarStart1 = _vrcActualRect2.X + (_nShortBarStart1 * _vxUPM) / _vxd
            _nShortBarEnd1 = _vrcActualRect2.X + (_nShortBarEnd1 * _vxUPM) / _vxd
            _nShortBarStart2 = _vrcActualRect2.X + (_nShortBarStart2 * _vxUPM) / _vxd
            _nShortBarEnd2 = _vrcActualRect2.X + (_nShortBarEnd2 * _vxUPM) / _vxd
            ' The main rectangle runs from the top gap to the long-bar bottom gap, over the main
            ' bars' horizontal extent.
            _barcode.SetActualMainRectangle(_nMainBarStart, _vrcActualRect2.Y + _iTopGap, _nMainBarEnd - _nMainBarStart, (_vrcActualRect2.Y + _vrcActualRect2.Height) - (_vrcActualRect2.Y + _iTopGap) - _iLongBarBottomGap)
            rect = _barcode.ActualAddOnRectangle
            _barcode.SetActualAddOnRectangle(_nAddOnStart, _vrcActualRect2.Y + _iAddonTopGap, _nAddOnEnd - _nAddOnStart, (_vrcActualRect2.Y + _vrcActualRect2.Height) - (_vrcActualRect2.Y + _iAddonTopGap) - _iAddonBottomGap)
        End Sub

        Private Sub DrawEnd()
            _barcode.SetActualRectangle(_vrcActualRect.X, _vrcActualRect.Y, _vrcActualRect.Width, _vrcActualRect.Height)
        End Sub

        Private Sub DrawInit()
            _iCopyrightTextGap = 0
            _bCopyrightTextAbove = _random Is Nothing OrElse (_random.Next(1) Mod 2) = 0
            _fontCopyright = Nothing
            _fontOld = Nothing
            _UPCSmallFont = Nothing
            ' POSTNET, PLANET and ROYALMAIL always hide the main caption.
            If _barcode._type = BarcodeType.POSTNET OrElse _barcode._type = BarcodeType.PLANET OrElse _barcode._type = BarcodeType.ROYALMAIL Then
                _flags = _flags Or BarcodeDrawFlags.HideMainText
            End If
            ' Conflicting placements are settled here: add-on text at top beats at bottom, and
            ' main text at bottom beats at top.
            If (_flags And BarcodeDrawFlags.AddOnTextAtTop) <> 0 Then
                _flags = _flags And Not BarcodeDrawFlags.AddOnTextAtBottom
            End If
            If (_flags And BarcodeDrawFlags.MainTextAtBottom) <> 0 Then
                _flags = _flags And Not BarcodeDrawFlags.MainTextAtTop
            End If
            _iRef = _barcode.BarTypeWidths(0)
            _iModuleNum = _barcode.ModuleCount
        End Sub

        ''' <summary>
        ''' Writes one centred line instead of a full barcode; when text is Nothing it is built from
        ''' the original data, adding " / " and the add-on data when present.
        ''' </summary>
        Private Sub DrawTextOnly(ByVal text As String)
            If text Is Nothing Then
                Dim sb As New System.Text.StringBuilder
                If _barcode._acOrigData IsNot Nothing Then
                    sb.Append(_barcode._acOrigData)
                End If
                If _barcode._acOrigAddOnData IsNot Nothing Then
                    sb.Append(" / ")
                    sb.Append(_barcode._acOrigAddOnData)
                End If
                text = sb.ToString()
            End If
            Dim x As Single = _rectOrig.X + _rectOrig.Width / 2
            Dim y As Single = _rectOrig.Y + _rectOrig.Height / 2
            DrawAlignedChars(_g, text.ToCharArray, 0, text.Length, x, y, _fontNormal, _fm, _brushText, BarcodePainter.TA_CENTER Or BarcodePainter.TA_BASELINE)
        End Sub

        Private Sub DrawTexts()
            Dim rect As RectangleF = New RectangleF(0, 0, 0, 0)
            Dim style As UInt32 = _barcode._symbol.GetStyle
            Dim addOnCaptionArray As Char() = GetAddOnCaption()
            Dim i As Integer
            If addOnCaptionArray IsNot Nothing Then
                If (_flags And BarcodeDrawFlags.HideAddOnText) = 0 Then
                    rect.X = _nAddOnStart
                    rect.Width = _nAddOnEnd - rect.X
                    ' The top text band lies between the text gap and the add-on bars' top gap;
                    ' the bottom band lies between the bars' bottom gap and the text gap.
                    If (_flags And BarcodeDrawFlags.AddOnTextAtTop) <> 0 Then
                        rect.Y = _vrcActualRect2.Y + If(_vyd > 0, _iAddonTopGapForText, -_iAddonTopGapForText)
                        rect.Height = _vrcActualRect2.Y - rect.Y + If(_vyd > 0, _iAddonTopGap, -_iAddonTopGap)
                    Else
                        rect.Y = (_vrcActualRect2.Y + _vrcActualRect2.Height) - If(_vyd > 0, _iAddonBottomGap, -_iAddonBottomGap)
                        rect.Height = (_vrcActualRect2.Y + _vrcActualRect2.Height) - rect.Y - If(_vyd > 0, _iAddonBottomGapForText, -_iAddonBottomGapForText)
                    End If
                End If
                Dim x, y As Single
                If (_flags And BarcodeDrawFlags.NoStretchText) <> 0 Then
                    x = rect.X + rect.Width / 2
                    y = rect.Y
                    DrawAlignedChars(_g, addOnCaptionArray, 0, addOnCaptionArray.Length, x, y, _fontNormal, _fm, _brushText, BarcodePainter.TA_CENTER Or BarcodePainter.TA_TOP)
                Else
                    For i = 0 To addOnCaptionArray.Length - 1
                        ' Slot centres are at (2i+1)/(2n) of the width: three characters over 60
                        ' units land at 10, 30 and 50.
                        x = rect.X + (rect.Width * (2 * i + 1)) / (2 * addOnCaptionArray.Length)
                        y = rect.Y
                        DrawAlignedChars(_g, addOnCaptionArray, i, 1, x, y, _fontNormal, _fm, _brushText, BarcodePainter.TA_CENTER Or BarcodePainter.TA_TOP)
                    Next i
                End If
            End If
            Dim captionArray As Char() = GetCaption()
            If (_flags And BarcodeDrawFlags.HideMainText) = 0 Then
                ' One caption line is used unless split bar heights are in force with a default
                ' caption at the bottom; that case writes the digits in groups under the short-bar
                ' runs instead.
                If ((style And 2048UI) = 0) OrElse ((_flags And BarcodeDrawFlags.UniBarHeight) <> 0) OrElse ((_flags And BarcodeDrawFlags.MainTextAtTop) <> 0) OrElse (_barcode._acMsg IsNot Nothing) Then
                    rect.X = _nMainBarStart
                    rect.Width = _nMainBarEnd - rect.X
                    If (_flags And BarcodeDrawFlags.MainTextAtTop) <> 0 Then
                        rect.Y = _vrcActualRect2.Y + _iTopGapForText
                        rect.Height = _vrcActualRect2.Y - rect.Y + _iTopGap
                    Else
                        rect.Y = (_vrcActualRect2.Y + _vrcActualRect2.Height) - _iLongBarBottomGap
                        rect.Height = (_vrcActualRect2.Y + _vrcActualRect2.Height) - rect.Y - _iBottomGapForText
                    End If
                    Dim x, y As Single
                    If (_flags And BarcodeDrawFlags.NoStretchText) <> 0 Then
                        x = rect.X + rect.Width / 2
                        y = rect.Y
                        DrawAlignedChars(_g, captionArray, 0, captionArray.Length, x, y, _fontNormal, _fm, _brushText, BarcodePainter.TA_CENTER Or BarcodePainter.TA_TOP)
                    Else
                        For i = 0 To captionArray.Length - 1
                            x = rect.X + (rect.Width * (2 * i + 1)) / (2 * captionArray.Length)
                            y = rect.Y
                            DrawAlignedChars(_g, captionArray, i, 1, x, y, _fontNormal, _fm, _brushText, BarcodePainter.TA_CENTER Or BarcodePainter.TA_TOP)
                        Next i
                    End If
                Else
                    Dim iCharNumBeforeMain As Integer = 0
                    Dim iCharNumAtLeft As Integer = 0
                    Dim iCharNumAtRight As Integer = 0
                    rect.Y = (_vrcActualRect2.Y + _vrcActualRect2.Height) - _iShortBarBottomGap
                    rect.Height = (_vrcActualRect2.Y + _vrcActualRect2.Height) - rect.Y - (_iBottomGapForText + _fm.CellDescent)
                    ' Digit grouping per type: EAN-13 writes 1 digit in the left margin then 6 and
                    ' 6, EAN-8 writes 4 and 4, UPC-A writes 1, 5, 5 and one more after the bars,
                    ' and UPC-E writes 1, then 6, then the rest after the bars.
                    Select Case _barcode._type
                        Case BarcodeType.EAN13, BarcodeType.EAN13_2, BarcodeType.EAN13_5
                            iCharNumBeforeMain = 1
                            iCharNumAtLeft = 6
                            iCharNumAtRight = 6
                        Case BarcodeType.EAN8, BarcodeType.EAN8_2, BarcodeType.EAN8_5
                            iCharNumBeforeMain = 0
                            iCharNumAtLeft = 4
                            iCharNumAtRight = 4
                        Case BarcodeType.UPCA, BarcodeType.UPCA_2, BarcodeType.UPCA_5
                            iCharNumBeforeMain = 1
                            iCharNumAtLeft = 5
                            iCharNumAtRight = 5
                        Case BarcodeType.UPCE, BarcodeType.UPCE_2, BarcodeType.UPCE_5
                            iCharNumBeforeMain = 1
                            iCharNumAtLeft = 6
                            iCharNumAtRight = 0
                    End Select
                    rect.X = _nShortBarStart1
                    rect.Width = _nShortBarEnd1 - rect.X
                    ' The left group is spread over the first short run with the same slot-centre
                    ' formula, with baselines on the bottom of the text band.
                    For i = iCharNumBeforeMain To iCharNumBeforeMain + iCharNumAtLeft - 1
                        Dim x As Single = rect.X + (rect.Width * (2 * (i - iCharNumBeforeMain + 1) - 1)) / (2 * iCharNumAtLeft)
                        Dim y As Single = rect.Y + rect.Height
                        DrawAlignedChars(_g, captionArray, i, 1, x, y, _fontNormal, _fm, _brushText, BarcodePainter.TA_CENTER Or BarcodePainter.TA_BASELINE)
                    Next i
                    rect.X = _nShortBarStart2
                    rect.Width = _nShortBarEnd2 - rect.X
                    For i = iCharNumAtLeft + iCharNumBeforeMain To (iCharNumBeforeMain + iCharNumAtLeft) + iCharNumAtRight - 1
                        Dim x As Single = rect.X + (rect.Width * (2 * (i - iCharNumAtLeft - iCharNumBeforeMain + 1) - 1)) / (2 * iCharNumAtRight)
                        Dim y As Single = rect.Y + rect.Height
                        DrawAlignedChars(_g, captionArray, i, 1, x, y, _fontNormal, _fm, _brushText, BarcodePainter.TA_CENTER Or BarcodePainter.TA_BASELINE)
                    Next i
                    Dim isUpcType As Boolean = False
                    Select Case _barcode._type
                        Case BarcodeType.UPCA_2, BarcodeType.UPCA_5, BarcodeType.UPCE_2, BarcodeType.UPCE_5
                            isUpcType = True
                    End Select
                    ' The leading digit goes in the left clear area, in the small UPC font,
                    ' left-aligned at the bar area's edge.
                    If iCharNumBeforeMain > 0 Then
                        rect.X = _vrcActualRect2.X
                        rect.Width = rect.X - rect.X + (_barcode._symbol.GetMargin(BarcodeClearArea.Left) * _iRef * _vxUPM) / _vxd
                        Dim x As Single = rect.X
                        Dim y As Single = rect.Y + rect.Height
                        DrawAlignedChars(_g, captionArray, 0, 1, x, y, _UPCSmallFont, _fmUPCSmall, _brushText, BarcodePainter.TA_LEFT Or BarcodePainter.TA_BASELINE)
                    End If
                    ' Any digit left after the groups goes after the main bars: centred between
                    ' main and add-on bars for UPC types with an add-on, otherwise right-aligned
                    ' at the bar area's right edge.
                    If (captionArray.Length - iCharNumBeforeMain - iCharNumAtLeft - iCharNumAtRight) > 0 Then
                        Dim uAlign As UInt32
                        If isUpcType Then
                            uAlign = BarcodePainter.TA_CENTER Or BarcodePainter.TA_BASELINE
                        Else
                            uAlign = BarcodePainter.TA_RIGHT Or BarcodePainter.TA_BASELINE
                        End If
                        rect.X = _nMainBarEnd
                        If isUpcType Then
                            rect.Width = _nAddOnStart - rect.X
                        Else
                            rect.Width = (_vrcActualRect2.X + _vrcActualRect2.Width) - rect.X
                        End If
                        Dim x As Single
                        If isUpcType Then
                            x = rect.X + rect.Width / 2
                        Else
                            x = rect.X + rect.Width
                        End If
                        Dim y As Single = rect.Y + rect.Height
                        DrawAlignedChars(_g, captionArray, iCharNumBeforeMain + iCharNumAtLeft + iCharNumAtRight, 1, x, y, _UPCSmallFont, _fmUPCSmall, _brushText, uAlign)
                    End If
                End If
            End If
            If _copyrightText IsNot Nothing Then
                Dim str As String = _copyrightText
                Dim uAlign As UInt32 = If(_bCopyrightTextAbove, CType(BarcodePainter.TA_TOP Or BarcodePainter.TA_CENTER, UInt32), CType(BarcodePainter.TA_BOTTOM Or BarcodePainter.TA_CENTER, UInt32))
                DrawAlignedChars(_g, str.ToCharArray, 0, str.Length, _vrcActualRect.X + _vrcActualRect.Width / 2, If(_bCopyrightTextAbove, _vrcActualRect.Y, _vrcActualRect.Y + _vrcActualRect.Height), _fontCopyright, _fmCopyright, _brushText, uAlign)
            End If
        End Sub

        ''' <summary>
        ''' An explicit add-on message wins over the symbol's own add-on text.
        ''' </summary>
        Private Function GetAddOnCaption() As Char()
            If _barcode._acAddOnMsg IsNot Nothing Then
                Return _barcode._acAddOnMsg
            Else
                Return _barcode._symbol.GetAddOnText(False)
            End If
        End Function

        ''' <summary>
        ''' An explicit message wins over the default caption, which the Barcode builds from the
        ''' current flags.
        ''' </summary>
        Private Function GetCaption() As Char()
            If _barcode._acMsg IsNot Nothing Then
                Return _barcode._acMsg
            Else
                Return _barcode.GetDefaultCaption(_flags)
            End If
        End Function

        ''' <summary>
        ''' Collects the family's design-unit metrics plus the ratio of the font's height on this
        ''' Graphics to its line spacing, so FontMetric can express them in world units.
        ''' </summary>
        Private Function GetFontMetric(ByVal font As Font, ByVal g As Graphics) As FontMetric
            Dim ff As FontFamily = font.FontFamily
            Dim style As FontStyle = font.Style
            Dim fHeightToWorld As Single = font.GetHeight(_g) / ff.GetLineSpacing(style)
            Return New FontMetric(ff.GetCellAscent(style), ff.GetCellDescent(style), ff.GetEmHeight(style), ff.GetLineSpacing(style), fHeightToWorld)
        End Function

        Private Sub PrepareCopyright()
            Dim iSlicingNum As Integer
            Select Case _barcode._type
                Case BarcodeType.UPCA, BarcodeType.UPCE, BarcodeType.UPCA_2, BarcodeType.UPCA_5, BarcodeType.UPCE_2, BarcodeType.UPCE_5
                    iSlicingNum = 6

                Case BarcodeType.POSTNET, BarcodeType.ROYALMAIL, BarcodeType.PLANET
                    iSlicingNum = 4

                Case Else
                    iSlicingNum = 5
            End Select
            _iCopyrightTextGap = _vrcActualRect.Height / iSlicingNum
            If _bCopyrightTextAbove Then
                _vrcActualRect2.Y = _vrcActualRect.Y + _iCopyrightTextGap
                _vrcActualRect2.Height = _vrcActualRect.Height - _iCopyrightTextGap
            Else
                ' Below: only the height shrinks, because the bar area keeps its top edge.
                _vrcActualRect2.Height = (_vrcActualRect.Y + _vrcActualRect.Height) - _vrcActualRect2.Y - _iCopyrightTextGap
            End If
            ' The gap is also used as a font size, so it is made positive and at least 1; this
            ' happens after the rectangle is cut, so a negative height still moves the area in the
            ' right direction.
            If _iCopyrightTextGap < 0 Then
                _iCopyrightTextGap = -_iCopyrightTextGap
            ElseIf _iCopyrightTextGap = 0 Then
                _iCopyrightTextGap = 1
            End If
            Dim fontHeight As Single = _iCopyrightTextGap
            Dim ff As New FontFamily("Arial")
            _ffCopyright = ff
            ' GraphicsUnit.World makes the font height equal the slice height in the current
            ' coordinates.
            _fontCopyright = New Font(ff, fontHeight, FontStyle.Regular, GraphicsUnit.World)
            _fmCopyright = GetFontMetric(_fontCopyright, _g)
        End Sub

        Private Sub PrepareDC()
            _fontOld = Nothing
            _UPCSmallFont = Nothing
            _fontOld = _barcode.Font
            Dim ff As FontFamily = _fontOld.FontFamily
            If (_fontOld.Unit = GraphicsUnit.Pixel) OrElse (_fontOld.Unit = GraphicsUnit.World) Then
                _fontNormal = New Font(ff, _fontOld.SizeInPoints, _fontOld.Style, GraphicsUnit.Point)
            Else
                _fontNormal = _fontOld
            End If
            _fm = GetFontMetric(_fontNormal, _g)
            Dim bShouldCreateSmallUPCFont As Boolean = False
            Select Case _barcode._type
                Case BarcodeType.UPCA, BarcodeType.UPCE, BarcodeType.UPCA_2, BarcodeType.UPCA_5, BarcodeType.UPCE_2, BarcodeType.UPCE_5
                    If (_flags And BarcodeDrawFlags.NoUpcSmallFont) = 0 AndAlso (_flags And BarcodeDrawFlags.HideMainText) = 0 Then
                        bShouldCreateSmallUPCFont = True
                    End If

                Case BarcodeType.EAN13_2, BarcodeType.EAN13_5, BarcodeType.EAN8_2, BarcodeType.EAN8_5
            End Select
            If bShouldCreateSmallUPCFont Then
                ' 8/10 of the normal size: a 10-point font gives an 8-point small font.
                _UPCSmallFont = New Font(ff, _fontNormal.Size * 8 / 10, _fontNormal.Style, _fontNormal.Unit)
                _fmUPCSmall = GetFontMetric(_UPCSmallFont, _g)
            Else
                ' The alias lets later code use _UPCSmallFont without checking for Nothing, and
                ' Draw sees the alias and skips disposing it twice.
                _UPCSmallFont = _fontNormal
                _fmUPCSmall = _fm
            End If
            _fontCopyright = _fontNormal
            _fmCopyright = _fm
            If _copyrightText IsNot Nothing Then
                PrepareCopyright()
            End If
        End Sub

        Private Shared Sub SetRectangle(ByVal dstRect As RectangleF, ByVal srcRect As RectangleF)
            dstRect.X = srcRect.X
            dstRect.Y = srcRect.Y
            dstRect.Width = srcRect.Width
            dstRect.Height = srcRect.Height
        End Sub

        Private Shared Sub SetRectangle(ByVal dstRect As RectangleF, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
            dstRect.X = x
            dstRect.Y = y
            dstRect.Width = width
            dstRect.Height = height
        End Sub

#End Region

#Region " Constants "

        ''' <summary>
        ''' Text-alignment bits for DrawAlignedChars, combined with Or: horizontal bits left, right
        ''' and center, and vertical bits top, bottom, vcenter and baseline.
        ''' </summary>
        Friend Const TA_BASELINE As UInt32 = 16
        Friend Const TA_BOTTOM As UInt32 = 32
        Friend Const TA_CENTER As UInt32 = 4
        Friend Const TA_LEFT As UInt32 = 1
        Friend Const TA_RIGHT As UInt32 = 2
        Friend Const TA_TOP As UInt32 = 8
        Friend Const TA_VCENTER As UInt32 = 64

#End Region

    End Class
End Namespace

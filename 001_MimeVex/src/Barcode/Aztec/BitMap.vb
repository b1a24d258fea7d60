' Builds the module grid of an Aztec symbol in a fixed integer array addressed by coordinates
' centred on the symbol's middle. Init must run first. It sets the coordinate bounds from the
' width and height, marks every used cell EMPTY, draws the finder rings and orientation marks,
' and, for non-compact symbols, lays reference grid lines on every coordinate divisible by 16.
' placeModeMessage then writes a bit string on the ring just outside the finder, stepping over
' grid cells. placeDominos spirals outward, pulling bits in pairs from a second bit string. setBit
' and getValueAt are the single place where centred coordinates become array indices.
Namespace Barcode.Aztec
	Friend Class BitMap

		''' <summary>
		''' Indices run 0 to 150, which holds the largest side length in SizeTable, 151. Cells are
		''' written with EMPTY, WHITE, BLACK, GRID_WHITE, GRID_BLACK, or bit values taken from a
		''' BitString.
		''' </summary>
		Private m_BitMatrix(150, 150) As Integer
		Private m_MaxX As Integer
		Private m_MaxY As Integer
		''' <summary>
		''' Negative half-extent of the symbol. Math.Abs(m_MinX) is the array index of coordinate 0;
		''' e.g. width 15 gives -7, so x = -7 maps to index 0.
		''' </summary>
		Private m_MinX As Integer
		Private m_MinY As Integer
		Private m_IsCompact As Boolean
		Private h As Integer
		Private w As Integer


		Private Const BLACK As Integer = 1
		Private Const d1 As Integer = 0
		''' <summary>
		''' A cell still holding -1 has not been written by any drawing step since Init.
		''' </summary>
		Private Const EMPTY As Integer = -1 'member variable of m_BitMatrix
		Private Const ENC_BINARY As Integer = 1
		Private Const ENC_NORMAL As Integer = 0
		Private Const BIT_SET As Integer = 1
		Private Const GRID_WHITE As Integer = 2
		Private Const GRID_BLACK As Integer = 3
		Private Const COL_NONE As Integer = -1
		Private Const COL_LAYERS As Integer = 0
		Private Const COL_START As Integer = 0
		Private Const COL_WORD_SIZE As Integer = 4
		Private Const COL_TOTAL_BITS As Integer = 5
		Private Const COL_MAX_DIGITS As Integer = 6
		Private Const COL_MAX_TEXT As Integer = 7
		Private Const COL_MAX_BYTES As Integer = 8
		Private Const MODE_UPPER As Integer = 1
		Private Const MODE_LOWER As Integer = 2
		Private Const MODE_MIXED As Integer = 3
		Private Const MODE_PUNCT As Integer = 4
		Private Const MODE_DIGIT As Integer = 5
		Private Const MODE_BINARY As Integer = 6
		Private Const CODE_MIXED_LATCH As Integer = 29
		Private Const CODE_BINARY_SHIFT As Integer = 31
		Private Const CODE_DIGIT_UPPER_LATCH As Integer = 14
		Private Const CODE_PUNCT_SHIFT As Integer = 0
		Private Const CODE_LOWER_LATCH As Integer = 28
		Private Const CODE_DIGIT_UPPER_SHIFT As Integer = 15
		Private Const CODE_UPPER_SHIFT As Integer = 28
		Private Const CODE_UPPER_LATCH As Integer = 29
		Private Const CODE_PUNCT_LATCH As Integer = 30
		Private Const CODE_PUNCT_UPPER_LATCH As Integer = 31
		Private Const WHITE As Integer = 0

		''' <summary>
		''' In every row, column 5 (COL_TOTAL_BITS) equals column 3 times column 4 (COL_WORD_SIZE),
		''' e.g. 17 × 6 = 102 and 230 × 10 = 2300. Columns 1 and 2 are equal odd side lengths from
		''' 15 to 151.
		''' </summary>
		Private Shared ReadOnly SizeTable As Integer(,) = New Integer(,) { _
			{1, 15, 15, 17, 6, 102, 13, 12, 6}, _
			{1, 19, 19, 21, 6, 126, 18, 15, 8}, _
			{2, 19, 19, 40, 6, 240, 40, 33, 19}, _
			{2, 23, 23, 48, 6, 288, 49, 40, 24}, _
			{3, 23, 23, 51, 8, 408, 70, 57, 33}, _
			{3, 27, 27, 60, 8, 480, 84, 68, 40}, _
			{4, 27, 27, 76, 8, 608, 110, 89, 53}, _
			{4, 31, 31, 88, 8, 704, 128, 104, 62}, _
			{5, 37, 37, 120, 8, 960, 178, 144, 87}, _
			{6, 41, 41, 156, 8, 1248, 232, 187, 114}, _
			{7, 45, 45, 196, 8, 1568, 294, 236, 145}, _
			{8, 49, 49, 240, 8, 1920, 362, 291, 179}, _
			{9, 53, 53, 230, 10, 2300, 433, 348, 214}, _
			{10, 57, 57, 272, 10, 2720, 516, 414, 256}, _
			{11, 61, 61, 316, 10, 3160, 601, 482, 298}, _
			{12, 67, 67, 364, 10, 3640, 691, 554, 343}, _
			{13, 71, 71, 416, 10, 4160, 793, 636, 394}, _
			{14, 75, 75, 470, 10, 4700, 896, 718, 446}, _
			{15, 79, 79, 528, 10, 5280, 1008, 808, 502}, _
			{16, 83, 83, 588, 10, 5880, 1123, 900, 559}, _
			{17, 87, 87, 652, 10, 6520, 1246, 998, 621}, _
			{18, 91, 91, 720, 10, 7200, 1378, 1104, 687}, _
			{19, 95, 95, 790, 10, 7900, 1511, 1210, 753}, _
			{20, 101, 101, 864, 10, 8640, 1653, 1324, 824}, _
			{21, 105, 105, 940, 10, 9400, 1801, 1442, 898}, _
			{22, 109, 109, 1020, 10, 10200, 1956, 1566, 976}, _
			{23, 113, 113, 920, 12, 11040, 2116, 1694, 1056}, _
			{24, 117, 117, 992, 12, 11904, 2281, 1826, 1138}, _
			{25, 121, 121, 1066, 12, 12792, 2452, 1963, 1224}, _
			{26, 125, 125, 1144, 12, 13728, 2632, 2107, 1314}, _
			{27, 131, 131, 1224, 12, 14688, 2818, 2256, 1407}, _
			{28, 135, 135, 1306, 12, 15672, 3007, 2407, 1501}, _
			{29, 139, 139, 1392, 12, 16704, 3205, 2565, 1600}, _
			{30, 143, 143, 1480, 12, 17760, 3409, 2728, 1702}, _
			{31, 147, 147, 1570, 12, 18840, 3616, 2894, 1806}, _
			{32, 151, 151, 1664, 12, 19968, 3832, 3067, 1914}}

		''' <summary>
		''' Row n carries n in column 0 for n = 0 to 31. A -1 means that row has no entry in that
		''' column, so the last column is filled only in rows 1 to 13.
		''' </summary>
		Private Shared ReadOnly CharTable As Integer(,) = New Integer(,) { _
			{0, -1, -1, -1, -1, -1}, _
			{1, 32, 32, 32, 13, 32}, _
			{2, 65, 97, 1, 3338, 48}, _
			{3, 66, 98, 2, 11808, 49}, _
			{4, 67, 99, 3, 11296, 50}, _
			{5, 68, 100, 4, 14880, 51}, _
			{6, 69, 101, 5, 33, 52}, _
			{7, 70, 102, 6, 34, 53}, _
			{8, 71, 103, 7, 35, 54}, _
			{9, 72, 104, 8, 36, 55}, _
			{10, 73, 105, 9, 37, 56}, _
			{11, 74, 106, 10, 38, 57}, _
			{12, 75, 107, 11, 39, 44}, _
			{13, 76, 108, 12, 40, 46}, _
			{14, 77, 109, 13, 41, -1}, _
			{15, 78, 110, 27, 42, -1}, _
			{16, 79, 111, 28, 43, -1}, _
			{17, 80, 112, 29, 44, -1}, _
			{18, 81, 113, 30, 45, -1}, _
			{19, 82, 114, 31, 46, -1}, _
			{20, 83, 115, 64, 47, -1}, _
			{21, 84, 116, 92, 58, -1}, _
			{22, 85, 117, 94, 59, -1}, _
			{23, 86, 118, 95, 60, -1}, _
			{24, 87, 119, 96, 61, -1}, _
			{25, 88, 120, 124, 62, -1}, _
			{26, 89, 121, 126, 63, -1}, _
			{27, 90, 122, 127, 91, -1}, _
			{28, -1, -1, -1, 93, -1}, _
			{29, -1, -1, -1, 123, -1}, _
			{30, -1, -1, -1, 125, -1}, _
			{31, -1, -1, -1, -1, -1}}


		''' <summary>
		''' Colours each cell within FinderRadius of the centre by its ring number p, the larger of
		''' |i| and |j|: even rings are BLACK and odd rings WHITE. A compact symbol (radius 4) gets
		''' black rings 0, 2 and 4 in a 9 by 9 square; a full one (radius 6) fills 13 by 13.
		''' </summary>
		Public Sub addFinder()
			Dim p As Integer
			Dim i As Integer
			Dim j As Integer
			Dim FinderRadius As Integer

			FinderRadius = 6
			If m_IsCompact Then
				FinderRadius = 4
			End If

			For i = -1 * FinderRadius To FinderRadius
				For j = -1 * FinderRadius To FinderRadius
					p = Math.Abs(i)
					If Math.Abs(j) > p Then
						p = Math.Abs(j)
					End If

					If (p + 1) Mod 2 = 0 Then
						Me.setBit(i, j, WHITE)
					Else
						Me.setBit(i, j, BLACK)
					End If
				Next
			Next
		End Sub

		''' <summary>
		''' Marks every row and column whose coordinate is divisible by 16, including 0 and negative
		''' multiples, since -16 Mod 16 is 0 in VB. A cell is GRID_WHITE when i + j is odd. Because
		''' Init runs this after addFinder, the finder's centre row and column become grid codes
		''' with the same colour sequence they had, e.g. (0,0) GRID_BLACK and (0,1) GRID_WHITE.
		''' </summary>
		Public Sub addGrids()
			Dim i As Integer
			Dim j As Integer
			Dim i1 As Integer
			Dim j1 As Integer

			For i = m_MinX To m_MaxX
				For j = m_MinY To m_MaxY
					i1 = i Mod 16
					j1 = j Mod 16

					If i1 = 0 OrElse j1 = 0 Then
						If (i + j + 1) Mod 2 = 0 Then
							setBit(i, j, GRID_WHITE)
						Else
							setBit(i, j, GRID_BLACK)
						End If
					End If
				Next
			Next
		End Sub

		''' <summary>
		''' Writes fixed black and white marks on the ring one cell outside the finder, at
		''' coordinates built from ±FinderRadius and ±(FinderRadius + 1), so each corner gets a
		''' different mix.
		''' </summary>
		Public Sub addOrientationBits()
			Dim x As Integer
			Dim FinderRadius As Integer
			FinderRadius = 6
			If m_IsCompact Then
				FinderRadius = 4
			End If

			' Draw orientation bits on all corners
			x = -1 * FinderRadius - 1
			setBit(x, -FinderRadius, WHITE)
			setBit(x, FinderRadius + 1, WHITE)
			setBit(-FinderRadius, FinderRadius + 1, WHITE)
			setBit(FinderRadius + 1, FinderRadius + 1, WHITE)
			setBit(FinderRadius + 1, FinderRadius, BLACK)
			setBit(FinderRadius + 1, FinderRadius + 1, WHITE)
			setBit(FinderRadius + 1, -FinderRadius, BLACK)
			setBit(FinderRadius + 1, x, BLACK)
			setBit(FinderRadius, x, WHITE)
			setBit(-FinderRadius, x, BLACK)
			setBit(x, x, BLACK)
			setBit(x, -FinderRadius, BLACK)
		End Sub

		Public Function getMaxX() As Integer
			Return m_MaxX
		End Function

		Public Function getMaxY() As Integer
			Return m_MaxY
		End Function

		Public Function getMinX() As Integer
			Return m_MinX
		End Function

		Public Function getMinY() As Integer
			Return m_MinY
		End Function

		''' <summary>
		''' Shifts centred coordinates by the negated minimums; with width and height 15,
		''' getValueAt(-7, 0) reads index (0, 7). There is no bounds check, so indices past 0..150
		''' raise IndexOutOfRangeException.
		''' </summary>
		Public Function getValueAt(x As Integer, y As Integer) As Integer
			Return m_BitMatrix(x + Math.Abs(m_MinX), y + Math.Abs(m_MinY))
		End Function

		''' <summary>
		''' Must precede every other call, because the bounds it sets drive all coordinate
		''' translation. Integer division sets the bounds, e.g. ww = 19 gives -9 to 9. Only the w by
		''' h corner of the array is reset. The grid is drawn last so it overrides the finder cells
		''' on axis 0.
		''' </summary>
		Public Sub Init(ww As Integer, hh As Integer, compact As Boolean)
			Dim i As Integer
			Dim j As Integer

			w = ww
			h = hh
			m_IsCompact = compact

			m_MinY = -1 * ((h - 1) \ 2)
			m_MinX = -1 * ((w - 1) \ 2)
			m_MaxY = (h - 1) \ 2
			m_MaxX = (w - 1) \ 2

			For i = 0 To w - 1
				For j = 0 To h - 1
					m_BitMatrix(i, j) = EMPTY
				Next
			Next

			addFinder()
			addOrientationBits()

			If Not m_IsCompact Then
				addGrids()
			End If
		End Sub

		''' <summary>
		''' Each pass of the outer loop fills one two-cell-wide ring in four legs of cell pairs,
		''' each pair taking two bits from bs, then moves two cells outward. For full symbols, cells
		''' on grid lines are skipped and start offsets shift past them; compact disables the
		''' per-cell skip tests. Worked case, compact 15 by 15: one pass with startY = -7 and startX
		''' = -5 places four legs of 13 pairs (104 cells). startY then becomes -9, below m_MinY =
		''' -7, and the loop ends.
		''' </summary>
		Public Sub placeDominos(bs As BitString, compact As Boolean)
			Dim startY As Integer
			Dim startX As Integer
			Dim i As Integer
			Dim j As Integer
			Dim x As Integer
			Dim y As Integer
			Dim pos As Integer
			Dim endJ As Integer
			Dim col As Integer
			Dim FinderRadius As Integer

			FinderRadius = 6
			If compact Then
				FinderRadius = 4
			End If

			startY = -FinderRadius - 3
			startX = -FinderRadius - 1 'start from top right
			While startY >= m_MinY
				y = startY
				j = startY
				x = startY + 1
				pos = startX

				If x Mod 16 = 0 Then
					x = x - 1
					j = j - 1
					y = y - 1
				End If

				If j Mod 16 = 0 Then
					j = j - 1
					y = y - 1
				End If

				' i is the far end of the first leg and, negated, of the third. It grows by one
				' when startX - 1 or startX - 2 lies on a grid line, to make up for the skipped
				' cell.
				i = Math.Abs(startX) + 2

				If (pos - 1) Mod 16 = 0 OrElse (pos - 2) Mod 16 = 0 Then
					i = i + 1
				End If

				While pos <= i
					If pos Mod 16 <> 0 OrElse compact Then
						setBit(pos, x, bs.getAndRemoveBitsFILO(1))
						setBit(pos, j, bs.getAndRemoveBitsFILO(1))
					End If

					pos = pos + 1 'go left
				End While

				endJ = Math.Abs(j)
				j = x + 1
				pos = Math.Abs(startX) + 2
				col = Math.Abs(startX) + 1

				If col Mod 16 = 0 Then
					col = col + 1
					pos = pos + 1
				End If

				If pos Mod 16 = 0 Then
					pos = pos + 1
				End If

				While j <= endJ
					If j Mod 16 <> 0 OrElse compact Then
						setBit(col, j, bs.getAndRemoveBitsFILO(1))
						setBit(pos, j, bs.getAndRemoveBitsFILO(1))
					End If

					j = j + 1 'go down
				End While

				j = Math.Abs(startY)
				x = Math.Abs(startY + 1)
				pos = col - 1

				If x Mod 16 = 0 Then
					x = x + 1
					j = j + 1
					startY = startY - 1
				End If

				If j Mod 16 = 0 Then
					j = j + 1
					startY = startY - 1
				End If

				While pos >= -1 * i
					If pos Mod 16 <> 0 OrElse compact Then
						setBit(pos, x, bs.getAndRemoveBitsFILO(1))
						setBit(pos, j, bs.getAndRemoveBitsFILO(1))
					End If

					pos = pos - 1 ' go right
				End While

				j = x - 1
				pos = startX - 2
				col = startX - 1

				If col Mod 16 = 0 Then
					col = col - 1
					pos = pos - 1
					startX = startX - 1
				End If

				If pos Mod 16 = 0 Then
					pos = pos - 1
					startX = startX - 1
				End If

				While j >= y
					If j Mod 16 <> 0 OrElse compact Then
						setBit(col, j, bs.getAndRemoveBitsFILO(1))
						setBit(pos, j, bs.getAndRemoveBitsFILO(1))
					End If

					j = j - 1 'go up
				End While

				startY = startY - 2
				startX = startX - 2
			End While
		End Sub

		''' <summary>
		''' Splits bs into four runs of getLength() \ 4 bits and writes them on the four sides of
		''' the ring at distance FinderRadius + 1, reading bits in order. A cell already holding
		''' GRID_WHITE or GRID_BLACK (2 or 3) shifts the rest of that side by one. So a full symbol
		''' with 40 bits puts 10 per side at -5 to -1 and 1 to 5, skipping the axis. Bits beyond a
		''' multiple of four stay in bs.
		''' </summary>
		Public Sub placeModeMessage(bs As BitString, compact As Boolean)
			Dim x As Integer
			Dim y As Integer
			Dim i As Integer
			Dim msgLen As Integer
			Dim FinderRadius As Integer

			FinderRadius = 6
			msgLen = bs.getLength() \ 4

			If compact Then
				FinderRadius = 4
			End If

			x = -FinderRadius - 1
			y = -FinderRadius + 1

			For i = 0 To msgLen - 1
				If getValueAt(y + i, x) = 2 OrElse getValueAt(y + i, x) = 3 Then
					y = y + 1
				End If

				If bs.getAndRemoveBits(1) = 0 Then
					setBit(y + i, x, WHITE)
				Else
					setBit(y + i, x, BLACK)
				End If
			Next

			x = -FinderRadius + 1
			y = FinderRadius + 1

			For i = 0 To msgLen - 1
				If getValueAt(y, x + i) = 2 OrElse getValueAt(y, x + i) = 3 Then
					x = x + 1
				End If

				If bs.getAndRemoveBits(1) = 0 Then
					setBit(y, x + i, WHITE)
				Else
					setBit(y, x + i, BLACK)
				End If
			Next

			x = FinderRadius + 1
			y = -FinderRadius + 2

			' On the last two sides the runs are written in descending order. Compact symbols
			' start one lower so the run stays symmetric, e.g. 28 bits give 7 cells from 3 down to
			' -3. Full symbols start at -FinderRadius + 2 because the grid skip pulls the run down
			' by one, ending at -5.
			If compact Then
				y = -FinderRadius + 1
			End If

			For i = msgLen - 1 To 0 Step -1
				If getValueAt(y + i, x) = 2 OrElse getValueAt(y + i, x) = 3 Then
					y = y - 1
				End If
				If bs.getAndRemoveBits(1) = 0 Then
					setBit(y + i, x, WHITE)
				Else
					setBit(y + i, x, BLACK)
				End If
			Next

			x = -FinderRadius + 2

			If compact Then
				x = -FinderRadius + 1
			End If

			y = -FinderRadius - 1

			For i = msgLen - 1 To 0 Step -1
				If getValueAt(y, x + i) = 2 OrElse getValueAt(y, x + i) = 3 Then
					x = x - 1
				End If
				If bs.getAndRemoveBits(1) = 0 Then
					setBit(y, x + i, WHITE)
				Else
					setBit(y, x + i, BLACK)
				End If
			Next
		End Sub

		''' <summary>
		''' Writes unconditionally, so later calls overwrite earlier ones; this is how addGrids
		''' replaces finder cells.
		''' </summary>
		Public Sub setBit(x As Integer, y As Integer, value As Integer)
			m_BitMatrix(x + Math.Abs(m_MinX), y + Math.Abs(m_MinY)) = value
		End Sub

	End Class

End Namespace

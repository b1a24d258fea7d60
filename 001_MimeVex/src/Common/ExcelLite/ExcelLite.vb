#Region " Imports "
Imports System
Imports System.IO
Imports System.Web
Imports System.Web.Caching
Imports System.ComponentModel
Imports MimeVex.Common.ExcelLite.Properties
#End Region

Namespace Common.ExcelLite

	#Region " enum RowColumnResolutionMethod "

	'''<summary>
	''' Specified which order should be used while resolving position of a cell in worksheet.
	''' </summary>
	''' <seealso cref="ExcelWorksheet.this[string, RowColumnResolutionMethod]"/>
	Public Enum RowColumnResolutionMethod

		'''<summary>
		''' First numeric component is treated as row then numeric component.
		'''</summary>
		''' <example>
		''' A1 = row 1, column 1
		''' A2 = row 1, column 2
		''' B1 = row 2, column 1
		''' </example>
		RowOverColumn

		'''<summary>
		''' First numeric component is treated as column then numeric component.
		'''</summary>
		''' <example>
		''' A1 = row 1, column 1
		''' A2 = row 2, column 1
		''' B1 = row 1, column 2
		''' </example>
		ColumnOverRow

	End Enum

	#End Region


	#Region " enum RangeIndexingMode "

	'''<summary>
	''' Specifies ExcelLite's behaviour when indexing multicell range while value
	''' is set/retrieved from cells within range.
	''' </summary>
	Public Enum RangeIndexingMode

		'''<summary>
		''' Row index wraps at the end of row while reading of writing value to multicell range.
		'''</summary>
		''' <example>
		''' In following range:
		''' 
		'''    4 5 6
		''' A 1 2 3
		''' B 4 5 6
		''' 
		''' Value of cell C2 is 6 and value of cell A3 is 4.
		'''</example>
		Rectangular

		'''<summary>
		''' Only one row is allowed for multicell range, row index is ignored for such range.
		'''</summary>
		''' <example>
		''' In following range:
		''' 
		'''    4 5 6
		''' A 1 2 3
		''' B 4 5 6
		''' 
		''' Value of cell C1 is 6 and value of cell A2 is 4.
		'''</example>
		Horizontal

		'''<summary>
		''' Only one column is allowed for multicell range, column index is ignored for such range.
		'''</summary>
		''' <example>
		''' In following range:
		''' 
		'''    4 5 6
		''' A 1 2 3
		''' B 4 5 6
		''' 
		''' Value of cell B2 is 5 and value of cell B3 is 6.
		'''</example>
		Vertical

	End Enum

	#End Region

	#Region " enum ExcelStringOptions "
	''' <summary>
	''' Byte-backed bit flags: combine them with Or and test them with And. Bit &amp;H2 has no
	''' member here.
	''' </summary>
	<Flags()> _
	Friend Enum ExcelStringOptions As Byte
		Uncompressed = &H1
		AsianPhonetic = &H4
		RichText = &H8
	End Enum
	#End Region

	#Region " enum ScriptPosition "

	'''<summary>
	''' Script position definitions.
	'''</summary>
	Public Enum ScriptPosition

		'''<summary>
		''' Script is written on normal position.
		'''</summary>
		Normal

		'''<summary>
		''' Script is written as superscript.
		'''</summary>
		Superscript

		'''<summary>
		''' Script is written as subscript.
		'''</summary>
		Subscript

	End Enum

	#End Region

	#Region " enum UnderlineStyle "

	'''<summary>
	''' Underline style definitions.
	'''</summary>
	Public Enum UnderlineStyle

		'''<summary>
		''' No underlining.
		'''</summary>
		None

		'''<summary>
		''' Single underlining.
		'''</summary>
		[Single] = &H1

		'''<summary>
		''' Double underlining.
		'''</summary>
		[Double] = &H2

		'''<summary>
		''' Single accounting underlining.
		'''</summary>
		SingleAccounting = &H21

		'''<summary>
		''' Double accounting underlining.
		'''</summary>
		DoubleAccounting = &H22

	End Enum

	#End Region

	#Region " enum VerticalAlignmentStyle "

	'''<summary>
	''' Vertical alignment style of cell's contents.
	''' Only applicable when cell is formatted to wrap text in multiple lines.
	'''</summary>
	Public Enum VerticalAlignmentStyle

		'''<summary>
		''' Contents are aligned near the top of cell.
		'''</summary>
		Top

		'''<summary>
		''' Contents are aligned at the vertical center of cell.
		'''</summary>
		Center

		'''<summary>
		''' Contents are aligned near the bottom of cell.
		'''</summary>
		Bottom

		'''<summary>
		''' Same as Top.
		'''</summary>
		Justify

	End Enum

	#End Region

	#Region " enum MultipleBorders "

	'''<summary>
	''' Border selection constants.
	'''</summary>
	<Flags()> _
	Public Enum MultipleBorders

		'''<summary>
		''' No borders.
		'''</summary>
		None = &H0

		'''<summary>
		''' Top border.
		'''</summary>
		Top = &H1

		'''<summary>
		''' Bottom border.
		'''</summary>
		Bottom = &H2

		'''<summary>
		''' Left border.
		'''</summary>
		Left = &H4

		'''<summary>
		''' Right border.
		'''</summary>
		Right = &H8

		'''<summary>
		''' Diagonal border that stretches from bottom-left corner of cell to top-right corner.
		'''</summary>
		DiagonalUp = &H10

		'''<summary>
		''' Diagonal border that stretches from top-left corner of cell to bottom-right corner.
		'''</summary>
		DiagonalDown = &H20

		'''<summary>
		''' Diagonal borders.
		'''</summary>
		'''<remarks>
		''' To access single diagonal borders request <see cref="IndividualBorder.DiagonalUp"/> and <see cref="IndividualBorder.DiagonalDown"/>.
		'''</remarks>
		Diagonal = &H30

		'''<summary>
		''' All top, left, bottom and right borders, normally applicable to 
		'''</summary>
		Outside = &HF

		'''<summary>
		''' All inside borders, when applicable to range of cells (i.e. inside broders are horizontal and vertical inside borders).
		''' See <see cref="HorizontalInsideBorders"/> and <see cref="VerticalInsideBorders"/> for detailed description.
		'''</summary>
		Horizontal = &H3

		'''<summary>
		''' All inside borders, when applicable to range of cells (i.e. inside broders are horizontal and vertical inside borders).
		''' See <see cref="HorizontalInsideBorders"/> and <see cref="VerticalInsideBorders"/> for detailed description.
		'''</summary>
		Vertical = &HC

		'''<summary>
		''' All available borders. Does not apply diagonal borders.
		'''</summary>
		All = &H3F

	End Enum

	'''<summary>
	''' Identifies individual border.
	'''</summary>
	Public Enum IndividualBorder

		'''<summary>
		''' Top border.
		'''</summary>
		Top

		'''<summary>
		''' Bottom border.
		'''</summary>
		Bottom

		'''<summary>
		''' Left border.
		'''</summary>
		Left

		'''<summary>
		''' Right border.
		'''</summary>
		Right

		'''<summary>
		''' Diagonal border that stretches from bottom-right corner of cell to top-left corner.
		'''</summary>
		DiagonalUp

		'''<summary>
		''' Diagonal border that stretches from top-left corner of cell to bottom-right corner.
		'''</summary>
		DiagonalDown
	End Enum

	#End Region

	#Region " enum XlsOptions "
	<Flags()> _
	Public Enum XlsOptions
		None = &H0
		''' <summary>
		''' This member is declared before PreserveGlobalRecords, but the explicit values fix each
		''' bit regardless of order.
		''' </summary>
		PreserveWorksheetRecords = &H2
		PreserveGlobalRecords = &H1
		PreserveSummaries = &H4
		''' <summary>
		''' PreserveAll is &amp;H1 Or &amp;H2 Or &amp;H4, so it has to include any preserve flag
		''' added later.
		''' </summary>
		PreserveAll = &H7
	End Enum
	#End Region

	#Region " enum BoundSheetVisibility "
	''' <summary>
	''' With no access modifier the type is Friend. The Byte values 0 to 2 come from declaration
	''' order, so reordering renumbers them.
	''' </summary>
	Enum BoundSheetVisibility As Byte
		Visible
		Hidden
		VeryHidden
	End Enum
	#End Region

	#Region " enum BoundSheetSheetType "
	''' <summary>
	''' The explicit values leave 3 to 5 without a member.
	''' </summary>
	Friend Enum BoundSheetSheetType As Byte
		WorksheetOrDialogSheet = &H0
		MSExcel40MacroSheet = &H1
		Chart = &H2
		VisualBasicModule = &H6
	End Enum
	#End Region

	#Region " enum BOFSubstreamType "
	''' <summary>
	''' UShort backing is needed because WorkspaceFile, &amp;H100, does not fit in a Byte.
	''' </summary>
	Friend Enum BOFSubstreamType As UShort
		WorkbookGlobals = &H5
		VisualBasic = &H6
		WorksheetDialogSheet = &H10
		Chart = &H20
		MacroSheet = &H40
		WorkspaceFile = &H100
	End Enum
	#End Region

	#Region " enum ColumnInfoOptions "
	<Flags()> _
	Friend Enum ColumnInfoOptions As UShort
		Hidden = &H1
		''' <summary>
		''' Collapsed is bit 12 (&amp;H1000). The bits between it and Hidden have no member.
		''' </summary>
		Collapsed = &H1000
	End Enum
	#End Region

	#Region " enum DefaultRowHeightOptions "
	<Flags()> _
	Friend Enum DefaultRowHeightOptions As UShort
		Unsynced = &H1
		AllZeroHeight = &H2
		SpaceAbove = &H4
		SpaceBelow = &H8
	End Enum
	#End Region

	#Region " enum FontOptions "
	<Flags()> _
	Friend Enum FontOptions As UShort
		''' <summary>
		''' Bits &amp;H1 and &amp;H4 have no member here.
		''' </summary>
		Italic = &H2
		Strikeout = &H8
	End Enum
	#End Region

	#Region " enum FormulaOptions "
	<Flags()> _
	Friend Enum FormulaOptions As UShort
		RecalculateAlways = &H1
		CalculateOnLoad = &H2
		SharedFormula = &H8
		''' <summary>
		''' All is &amp;HB, the Or of &amp;H1, &amp;H2 and &amp;H8, so bit &amp;H4 is not included.
		''' </summary>
		All = &HB
	End Enum
	#End Region

	#Region " enum FormulaTokenClass "
	''' <summary>
	''' Implicit values run 0 to 2, so an unset field is Reference.
	''' </summary>
	Friend Enum FormulaTokenClass
		Reference
		Variable
		Array
	End Enum
	#End Region

	#Region " enum FormulaTokenType "
	Friend Enum FormulaTokenType
		Empty
		Binary
		Unary
		Operand
		[Function]
		Control
	End Enum
	#End Region

	#Region " enum MsoBlipType "
	''' <summary>
	''' The values are explicit. 32 and 255 bound a range rather than naming single types.
	''' </summary>
	Friend Enum MsoBlipType
		[Error] = 0
		Unknown = 1
		Emf = 2
		Wmf = 3
		Mac = 4
		Jpeg = 5
		Png = 6
		Dib = 7
		msoblipFirstClient = 32
		msoblipLastClient = 255
	End Enum
	#End Region

	#Region " enum MsoOptions "
	''' <summary>
	''' These are plain identifiers, not flags. The values are sparse and must not be combined with
	''' Or.
	''' </summary>
	Friend Enum MsoOptions
		LockAgainstGrouping = 127
		TextId = 128
		TextDirection = 139
		SizeTextToFitShape = 191
		BlipId = 260
		BlipName = 261
		ForeColor = 385
		BackColor = 387
		NoFillHitTest = 447
		LineColor = 448
		NoLineDrawDash = 511
		ForeShadowColor = 513
		ShadowObscured = 575
		ShapeName = 896
	End Enum
	#End Region

	#Region " enum RowOptions "
	<Flags()> _
	Friend Enum RowOptions As UShort
		''' <summary>
		''' Default is zero, so testing it with And always gives zero. Compare the whole value with
		''' Default instead.
		''' </summary>
		[Default] = &H0
		Collapsed = &H10
		Hidden = &H20
		Unsynced = &H40
		GhostDirty = &H80
	End Enum
	#End Region

	#Region " enum SetupOptions "
	<Flags()> _
	Friend Enum SetupOptions As UShort
		PrintPagesInRows = &H1
		Portrait = &H2
		SomeNotInitialised = &H4
		PrintBlackWhite = &H8
		DraftQuality = &H10
		PrintCellNotes = &H20
		PaperOrientationInvalid = &H40
		UseStartPageNumber = &H80
		PrintNotesSheetEnd = &H200
		''' <summary>
		''' PrintErrorOptions spans bits 10 and 11. Mask it and shift right by 10 to read it; for
		''' example, &amp;H800 gives 2.
		''' </summary>
		PrintErrorOptions = &HC00
	End Enum
	#End Region

	#Region " enum WSBoolOptions "
	<Flags()> _
	Friend Enum WSBoolOptions As UShort
		ShowAutoBreaks = &H1
		Dialog = &H10
		ApplyStyles = &H20
		RowGroupBelow = &H40
		ColGroupRight = &H80
		FitToPage = &H100
		DspGuts = &H400
		AlternateExpEval = &H4000
		''' <summary>
		''' 32768 is &amp;H8000, the top bit of the UShort.
		''' </summary>
		AlternateForEntry = 32768
	End Enum
	#End Region

	#Region " enum Window1Options "
	<Flags()> _
	Friend Enum Window1Options As UShort
		Hidden = &H1
		Iconic = &H2
		DisplayHScroll = &H8
		DisplayVScroll = &H10
		ShowTabs = &H20
	End Enum
	#End Region

	#Region " enum WorksheetWindowOptions "
	<Flags()> _
	Friend Enum WorksheetWindowOptions As UShort
		''' <summary>
		''' Each member is a single bit from 0 through 11, so any combination fits in a UShort.
		''' </summary>
		ShowFormulas = &H1
		ShowGridLines = &H2
		ShowSheetHeaders = &H4
		FrozenPanes = &H8
		ShowZeroValues = &H10
		DefaultGridLineColor = &H20
		ColumnsFromRightToLeft = &H40
		ShowOutlineSymbols = &H80
		FrozenNoSplit = &H100
		SheetSelected = &H200
		SheetVisible = &H400
		ShowInPageBreakPreview = &H800
	End Enum
	#End Region

	#Region " enum XFOptions1 "
	<Flags()> _
	Friend Enum XFOptions1 As UShort
		CellLocked = &H1
		FormulaHidden = &H2
		StyleXF = &H4
		Prefix123 = &H8
	End Enum
	#End Region

	#Region " enum XFOptions2 "
	<Flags()> _
	Friend Enum XFOptions2 As UShort
		''' <summary>
		''' IndentLevel is a four-bit field in bits 0 to 3 holding 0 to 15, not a single flag.
		''' </summary>
		IndentLevel = &HF
		ShrinkToFit = &H10
		''' <summary>
		''' TextDirection covers bits 6 and 7, so (value And &amp;HC0) &gt;&gt; 6 gives 0 to 3.
		''' </summary>
		TextDirection = &HC0
		''' <summary>
		''' 64512 is &amp;HFC00, the six bits 10 to 15.
		''' </summary>
		UsedAttributes = 64512
	End Enum
	#End Region

	''' Defines different types of CSV files, according to delimiter.
	Public Enum CsvType
		''' <summary>
		''' Values 0 to 2 come from declaration order, so an unset field means comma-delimited.
		''' </summary>
		CommaDelimited
		SemicolonDelimited
		TabDelimited
	End Enum

	#Region " enum IoOperation "
	''' <summary>
	''' It has the same names in the same order as LimitEventOperation, so a value converts between
	''' the two unchanged.
	''' </summary>
	Public Enum IoOperation
		XlsReading
		CsvReading
		XlsWriting
		CsvWriting
	End Enum
	#End Region

	#Region " delegates "
	''' <summary>
	''' The sender/args signature lets this back a standard event declaration.
	''' </summary>
	Public Delegate Sub IoWarningEventHandler(ByVal sender As Object, ByVal e As IoWarningEventArgs)

	Public Delegate Sub LimitEventHandler(ByVal sender As Object, ByVal e As LimitEventArgs)
	#End Region

	#Region " enum ExcelInterchangeOperation "

	''' <summary>
	''' Obsolete turns each use into a compile warning and EditorBrowsable hides it from
	''' IntelliSense. Keep its order matching IoOperation.
	''' </summary>
	<Obsolete("Use IoOperation enumeration instead.") _
	, EditorBrowsable(EditorBrowsableState.Never)> _
	Public Enum LimitEventOperation

		''' Operation is reading of XLS file.
		XlsReading
		''' Operation is reading of CSV file.
		CsvReading
		''' Operation is writing of XLS file.
		XlsWriting
		''' Operation is writing of CSV file.
		CsvWriting
	End Enum

	#End Region

End Namespace

Imports System


Namespace Common.ExcelLite
    '/// <summary>
    '/// Represents an Excel worksheet's printer output.
    '/// </summary>
    '/// <remarks>
    '/// This class basically duplicates functionality present on Excel ActiveWindow.
    '/// </remarks>
    Public NotInheritable Class ExcelPrintOptions
        ' Fields
        Private parent As ExcelWorksheet

        ' Methods
        Friend Sub New(ByVal parent As ExcelWorksheet)
            ' This class holds no state of its own. Every property reads or writes a field of the
            ' parent worksheet, so two instances over one worksheet always agree.
            Me.parent = parent
        End Sub


        ' Properties
        '/// <summary>
        '/// Gets or sets percentage by which to expand or shrink worksheet output about gridlines.
        '/// </summary>
        Public Property AutomaticPageBreakScalingFactor() As Integer
            Get
                Return Me.parent.scalingFactor
            End Get
            Set(ByVal value As Integer)
                ' &HA is 10. Out-of-range values throw before anything on the worksheet changes.
                If ((value < &HA) OrElse (value > 400)) Then
                    Throw New ArgumentOutOfRangeException("value", value, "AutomaticPageBreakScalingFactor must be in range from 10 to 400.")
                End If
                Me.parent.scalingFactor = CInt(value)
                ' Every setter for scaling, copies, paper size, print resolution or orientation
                ' also clears bit &H4. VerticalPrintResolution, margins, fit-to-pages and start
                ' page leave it alone. Keep any new setter of the same kind in step.
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H4, False), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets a value indicating that worksheet is printed using draft quality.
        '/// </summary>
        '/// <remarks>
        '/// If <c> true </c> document will be printed using draft quality.
        '/// </remarks>
        Public Property DraftQuality() As Boolean
            Get
                Return Utilities.IsBitSet(CType(Me.parent.setupOptions, UShort), &H10)
            End Get
            Set(ByVal value As Boolean)
                ' Bit &H10 holds the draft flag. No other bit is touched.
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H10, value), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets the number of vertical pages that will be used when printing.
        '/// </summary>
        Public Property FitWorksheetHeightToPages() As Integer
            Get
                Return CInt(Me.parent.fitWorksheetHeightToPages)
            End Get
            Set(ByVal value As Integer)
                ' CUShort throws OverflowException for negative values or values above 65535. The
                ' same applies to every Integer setter here that converts with CUShort.
                Me.parent.fitWorksheetHeightToPages = CUShort(value)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets the number of horizontal pages that will be used when printing.
        '/// </summary>
        Public Property FitWorksheetWidthToPages() As Integer
            Get
                Return CInt(Me.parent.fitWorksheetWidthToPages)
            End Get
            Set(ByVal value As Integer)
                ' No range check beyond the UShort conversion, so zero is accepted.
                Me.parent.fitWorksheetWidthToPages = CUShort(value)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets the footer height (inches).
        '/// </summary>
        Public Property FooterMargin() As Double
            Get
                Return Me.parent.footerMargin
            End Get
            Set(ByVal value As Double)
                ' Margins are stored unvalidated, so negative or very large values pass through.
                Me.parent.footerMargin = value
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets the header height (inches).
        '/// </summary>
        Public Property HeaderMargin() As Double
            Get
                Return Me.parent.headerMargin
            End Get
            Set(ByVal value As Double)
                Me.parent.headerMargin = value
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets the number of copies that should be printed.
        '/// </summary>
        Public Property NumberOfCopies() As Integer
            Get
                Return CInt(Me.parent.numberOfCopies)
            End Get
            Set(ByVal value As Integer)
                Me.parent.numberOfCopies = CUShort(value)
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H4, False), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets the paper size used for printing. 
        '/// </summary>
        Public Property PaperSize() As Integer
            Get
                Return CInt(Me.parent.paperSize)
            End Get
            Set(ByVal value As Integer)
                Me.parent.paperSize = CUShort(value)
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H4, False), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets a value indicating that worksheet is printed using portrait orientation.
        '/// </summary>
        '/// <remarks>
        '/// Default value is <c>true</c> (portrait).
        '/// </remarks>
        Public Property Portrait() As Boolean
            Get
                Return Utilities.IsBitSet(CType(Me.parent.setupOptions, UShort), &H2)
            End Get
            Set(ByVal value As Boolean)
                ' Orientation is bit &H2, set means portrait. The setter also clears &H4 and &H40,
                ' so toggling orientation always resets both, whichever value is written.
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H2, value), SetupOptions)
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H4, False), SetupOptions)
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H40, False), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets a value indicating that document is printed using black and white mode.
        '/// </summary>
        '/// <remarks>
        '/// If value is <b>true</b>, document will be printed using Black and white mode; otherwise, <b>false</b> (default value).
        '/// </remarks>
        Public Property PrintBlackWhite() As Boolean
            Get
                Return Utilities.IsBitSet(CType(Me.parent.setupOptions, UShort), &H8)
            End Get
            Set(ByVal value As Boolean)
                ' Only bit &H8 changes.
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H8, value), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets a value indicating that cell notes should be printed with worksheet.
        '/// </summary>
        '/// <remarks>
        '/// If value is <b>true</b>, any cell notes will be printed with worksheet; otherwise, <b>false</b> (default value).
        '/// </remarks>
        Public Property PrintCellNotes() As Boolean
            Get
                Return Utilities.IsBitSet(CType(Me.parent.setupOptions, UShort), &H20)
            End Get
            Set(ByVal value As Boolean)
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H20, value), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets a value indicating that cell notes should be printed at end of the worksheet.
        '/// </summary>
        '/// <remarks>
        '/// If value is <b>true</b>, any cell notes will be printed at end of worksheet; otherwise, <b>false</b> (default value).
        '/// </remarks>
        Public Property PrintNotesSheetEnd() As Boolean
            Get
                Return Utilities.IsBitSet(CType(Me.parent.setupOptions, UShort), &H200)
            End Get
            Set(ByVal value As Boolean)
                ' Bit &H200 is independent of the &H20 cell-notes bit. Setting one does not set
                ' the other.
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H200, value), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets a value indication that pages are printed in columns.
        '/// </summary>
        '/// <remarks>
        '/// If value is <b>true</b>, page is printed by rows; otherwise, <b>false</b> (default value).
        '/// </remarks>
        Public Property PrintPagesInRows() As Boolean
            Get
                Return Utilities.IsBitSet(CType(Me.parent.setupOptions, UShort), &H1)
            End Get
            Set(ByVal value As Boolean)
                ' Bit &H1 is stored directly from the value.
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H1, value), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets the resolution to use when printing.
        '/// </summary>
        Public Property PrintResolution() As Integer
            Get
                Return CInt(Me.parent.printResolution)
            End Get
            Set(ByVal value As Integer)
                Me.parent.printResolution = CUShort(value)
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H4, False), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets value representing starting page number.
        '/// </summary>
        Public Property StartPageNumber() As Integer
            Get
                Return CInt(Me.parent.startPageNumber)
            End Get
            Set(ByVal value As Integer)
                ' Setting a number does not switch on bit &H80. UseStartPageNumber must be set
                ' separately for it to apply.
                Me.parent.startPageNumber = CUShort(value)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets a value indicating that custom starting page number is used.
        '/// </summary>
        Public Property UseStartPageNumber() As Boolean
            Get
                Return Utilities.IsBitSet(CType(Me.parent.setupOptions, UShort), &H80)
            End Get
            Set(ByVal value As Boolean)
                Me.parent.setupOptions = CType(Utilities.SetBit(CType(Me.parent.setupOptions, UShort), &H80, value), SetupOptions)
            End Set
        End Property

        '/// <summary>
        '/// Gets or sets the vertical resolution to use when printing.
        '/// </summary>
        Public Property VerticalPrintResolution() As Integer
            Get
                Return CInt(Me.parent.verticalPrintResolution)
            End Get
            Set(ByVal value As Integer)
                Me.parent.verticalPrintResolution = CUShort(value)
            End Set
        End Property
    End Class
End Namespace

Option Explicit On
Option Strict On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

Namespace Web.UI.Barcodes

    ''' <summary>
    ''' ToolboxBitmap looks up the bitmap as an embedded resource relative to the WebControl type,
    ''' not this class.
    ''' </summary>
    <ToolboxBitmap(GetType(WebControl), "Ico.BarcodeControl.bmp"), _
     CLSCompliant(False)> _
    Public Class BarcodeControl : Inherits Control

        ''' <summary>
        ''' Assigned only here, so the collection fields and the event handler wired in the
        ''' constructor keep referring to the same Barcode.
        ''' </summary>
        Private _barcode As New Barcode()

        ''' <summary>
        ''' Raised from OnBarcodeChanged with this control as sender, after Invalidate has queued a
        ''' repaint. It fires whenever _barcode raises its own BarcodeChanged, whichever route
        ''' changed the barcode.
        ''' </summary>
        <Description("Raised when the barcode changes")> _
        Public Event BarcodeChanged As EventHandler

        ''' <summary>
        ''' Taken once from _barcode in the constructor. As a ReadOnly field it cannot be pointed at
        ''' another collection later.
        ''' </summary>
        <Description("Barcode clear areas collection.")> _
        Public ReadOnly ClearAreas As ClearAreaCollection

        ''' <summary>
        ''' Same pattern as ClearAreas: filled once in the constructor from _barcode.BarTypeWidths
        ''' and never reassigned, so it keeps whatever that getter returned at that moment.
        ''' </summary>
        <Description("Bar type widths collection.")> _
        Public ReadOnly BarTypeWidths As StripeTypeWidthCollection

        ''' <summary>
        ''' Counterpart of BarTypeWidths for spaces. Both are StripeTypeWidthCollection fields read
        ''' from _barcode during construction.
        ''' </summary>
        <Description("Space type widths collection.")> _
        Public ReadOnly SpaceTypeWidths As StripeTypeWidthCollection

        ''' <summary>
        ''' Copies the barcode's appearance into Control, takes the three collections from it and
        ''' subscribes to its change event. Nothing is drawn here.
        ''' </summary>
        Public Sub New()
            ' VB requires this call before any other statement. The _barcode field initializer
            ' runs right after it and before the lines below, so every statement after this one
            ' can read _barcode; while Control's own constructor runs, _barcode is still Nothing.
            MyBase.New()
            ' The base Font and colors start from _barcode's values, so Control's stored values
            ' match what the overridden getters return.
            MyBase.Font = _barcode.Font
            ' MyBase is used instead of Me to bypass the overridden setters, which would also
            ' write the value back into _barcode, where it came from.
            MyBase.BackColor = _barcode.BackColor
            MyBase.ForeColor = _barcode.ForeColor
            ' ClearAreas, BarTypeWidths and SpaceTypeWidths are ReadOnly fields, so these three
            ' lines are the only place they can be assigned; a derived class cannot replace them.
            Me.ClearAreas = _barcode.ClearAreas
            Me.BarTypeWidths = _barcode.BarTypeWidths
            Me.SpaceTypeWidths = _barcode.SpaceTypeWidths
            ' The barcode is laid out in ClientRectangle on every paint, so a resize must repaint
            ' the whole client area, not just the newly exposed part.
            Me.ResizeRedraw = True
            ' Relays every BarcodeChanged from _barcode to a repaint and to this control's event.
            ' This includes changes made directly through the Barcode property.
            AddHandler _barcode.BarcodeChanged, AddressOf Barcode_BarcodeChanged
        End Sub

        ''' <summary>
        ''' The sender is ignored. The same EventArgs instance is passed on, so this control's
        ''' subscribers receive the barcode's arguments unchanged.
        ''' </summary>
        Private Sub Barcode_BarcodeChanged(ByVal sender As Object, _
                                           ByVal e As EventArgs)
            ' Goes through the overridable method rather than raising the event here, so a derived
            ' class that overrides OnBarcodeChanged sees every barcode change.
            OnBarcodeChanged(e)
        End Sub

        ''' <summary>
        ''' Draws this control's barcode onto any Graphics inside rect, independent of the control's
        ''' own surface.
        ''' </summary>
        <Description("Draws the barcode to a Graphics object.")> _
        Public Sub Draw(g As System.Drawing.Graphics, _
                        rect As System.Drawing.RectangleF, _
                        extraFlags As BarcodeDrawFlags, _
                        textOnlyString As String)
            ' Forwards all four arguments unchanged. This method neither invalidates the control
            ' nor paints on its surface, so it can render onto a printer or bitmap Graphics.
            _barcode.Draw(g, rect, extraFlags, textOnlyString)
        End Sub

        ''' <summary>
        ''' Adds a GraphicsUnit and a scale to the first overload. Both pass straight to the
        ''' matching _barcode.Draw overload.
        ''' </summary>
        <Description("Draws the barcode to a Graphics object.")> _
        Public Sub Draw(g As System.Drawing.Graphics, _
                rect As System.Drawing.RectangleF, _
                unit As System.Drawing.GraphicsUnit, _
                scale As Single, _
                extraFlags As BarcodeDrawFlags, _
                textOnlyString As String)
            ' The rect is handed over as given; no conversion to or from the control's client
            ' coordinates happens here.
            _barcode.Draw(g, rect, unit, scale, extraFlags, textOnlyString)
        End Sub

        ''' <summary>
        ''' The fullest overload, taking orientation, font and both colors per call. None of this
        ''' control's property setters run, so MyBase.Font and the MyBase colors are not touched.
        ''' </summary>
        <Description("Draws the barcode to a Graphics object.")> _
        Public Sub Draw(g As System.Drawing.Graphics, _
                        rect As System.Drawing.RectangleF, _
                        unit As System.Drawing.GraphicsUnit, _
                        scale As Single, _
                        orientation As MimeVex.Web.UI.Barcodes.BarcodeOrientation, _
                        font As System.Drawing.Font, _
                        clrFore As System.Drawing.Color, _
                        clrBack As System.Drawing.Color, _
                        flags As MimeVex.Web.UI.Barcodes.BarcodeDrawFlags, _
                        textOnlyString As String)
            ' The arguments keep their declared order, so the call binds to the ten-parameter
            ' Barcode.Draw overload.
            _barcode.Draw(g, rect, unit, scale, orientation, font, clrFore,
                          clrBack, flags, textOnlyString)
        End Sub

        ''' <summary>
        ''' Shared: the answer depends only on the Barcode type, not on any control instance.
        ''' </summary>
        <Description("Returns an enumerator to enumerate the supported barcode types/symbologies.")> _
        Public Shared Function EnumerateBarcodeTypes() As BarcodeTypeEnumerator
            ' The type is written out in full because the class also has a property called
            ' Barcode. The qualified name makes this Shared call refer to the type, not to that
            ' property.
            Return MimeVex.Web.UI.Barcodes.Barcode.EnumerateBarcodeTypes()
        End Function

        ''' <summary>
        ''' moduleWidth is forwarded as is. The control's ClientSize plays no part in the
        ''' enumeration.
        ''' </summary>
        <Description("Returns an enumerator to enumerate the bars in the barcode image.")> _
        Public Function EnumerateBars(ByVal moduleWidth As Integer) _
                          As MimeVex.Web.UI.Barcodes.BarEnumerator
            Return _barcode.EnumerateBars(moduleWidth)
        End Function

        ''' <summary>
        ''' Like the other Get functions below, it returns a Char array from _barcode, while the
        ''' String property of the same name, here ActualAddOnData, reads the same barcode.
        ''' </summary>
        <Description("Gets the actual add-on barcode data corresponding to the add-on barcode image.")> _
        Public Function GetActualAddOnData() As Char()
            Return _barcode.GetActualAddOnData()
        End Function

        <Description("Gets the actual data corresponding to the barcode image.")> _
        Public Function GetActualData() As Char()
            ' Char array form of the ActualData property. Both read from the one _barcode.
            Return _barcode.GetActualData()
        End Function

        <Description("Gets the add-on barcode caption")> _
        Public Function GetAddOnCaption() As Char()
            Return _barcode.GetAddOnCaption()
        End Function

        <Description("Gets the add-on barcode data.")> _
        Public Function GetAddOnData() As Char()
            Return _barcode.GetAddOnData()
        End Function

        ''' <summary>
        ''' Shared and keyed by the barcodeType argument, so any symbology can be queried without
        ''' changing this control's BarcodeType. The instance property Characteristics reads
        ''' _barcode instead.
        ''' </summary>
        <Description("Gets the barcode characteristics given a barcode type.")> _
        Public Shared Function GetBarcodeCharacteristics( _
                                    ByVal barcodeType As BarcodeType) _
                                As BarcodeCharacteristics
            Return MimeVex.Web.UI.Barcodes.Barcode.GetBarcodeCharacteristics(barcodeType)
        End Function

        ''' <summary>
        ''' Shared counterpart of the DefaultDrawFlags property, taking the symbology as an
        ''' argument.
        ''' </summary>
        <Description("Gets the default draw flags given a barcode type.")> _
        Public Shared Function GetBarcodeDefaultDrawFlags( _
                                       ByVal barcodeType As BarcodeType) _
                                   As BarcodeDrawFlags
            Return MimeVex.Web.UI.Barcodes.Barcode.GetBarcodeDefaultDrawFlags(barcodeType)
        End Function

        ''' <summary>
        ''' Shared counterpart of DrawFlagsMask. Like the two functions above, it needs no control
        ''' instance.
        ''' </summary>
        <Description("Gets the default draw flags mask given a barcode type.")> _
        Public Shared Function GetBarcodeDrawFlagsMask( _
                                       ByVal barcodeType As BarcodeType) _
                                       As BarcodeDrawFlags
            Return MimeVex.Web.UI.Barcodes.Barcode.GetBarcodeDrawFlagsMask(barcodeType)
        End Function

        ''' <summary>
        ''' Char array form of the Caption property. SetCaption is its setter counterpart.
        ''' </summary>
        <Description("Gets the barcode caption")> _
        Public Function GetCaption() As Char()
            Return _barcode.GetCaption()
        End Function

        <Description("Gets the check character(s) of the barcode data.")> _
        Public Function GetCheckChars() As Char()
            Return _barcode.GetCheckChars()
        End Function

        ''' <summary>
        ''' GetData and SetData pair with the Data property, just as GetFullData pairs with FullData
        ''' and GetCheckChars with CheckChars.
        ''' </summary>
        <Description("Gets the barcode data.")> _
        Public Function GetData() As Char()
            Return _barcode.GetData()
        End Function

        <Description("Gets the default barcode caption.")> _
        Public Function GetDefaultCaption() As Char()
            Return _barcode.GetDefaultCaption()
        End Function

        <Description("Gets the full barcode data including any check character(s).")> _
        Public Function GetFullData() As Char()
            Return _barcode.GetFullData()
        End Function

        ''' <summary>
        ''' Shared helper. It needs no barcode state, only the ImageFormat passed in.
        ''' </summary>
        <Description("Converts an image format to a MIME type.")> _
        Public Shared Function ImageFormatToMimeType( _
                                    ByVal format As _
                                    Imaging.ImageFormat) As String
            Return MimeVex.Web.UI.Barcodes.Barcode.ImageFormatToMimeType(format)
        End Function

        ''' <summary>
        ''' Size comes from barcodeWidth and barcodeHeight, not from the control's client size.
        ''' </summary>
        <Description("Generates a barcode image and writes it to an output stream.")> _
        Public Sub MakeImage(ByVal imageType As Imaging.ImageFormat, _
                             ByVal barcodeWidth As Integer, _
                             ByVal barcodeHeight As Integer, _
                             ByVal isBarWidth As Boolean, _
                             ByVal transparent As Boolean, _
                             ByVal textOnly As String, _
                             ByVal os As IO.Stream)
            ' All seven arguments pass through unchanged. The image goes to os, and this method
            ' never invalidates or repaints the control.
            _barcode.MakeImage(imageType, barcodeWidth, barcodeHeight, _
                               isBarWidth, transparent, textOnly, os)
        End Sub

        ''' <summary>
        ''' Protected Friend lets code in the same assembly, as well as derived classes, raise the
        ''' event.
        ''' </summary>
        <Description("Raises the barcode changed event.")> _
        Protected Friend Overridable Sub OnBarcodeChanged(ByVal e As EventArgs)
            ' Invalidate runs first, so the repaint is queued even if an event handler throws. An
            ' override must call this base method, or the control stops repainting on barcode
            ' changes and the event is no longer raised.
            Invalidate()
            ' The sender is this control, not the wrapped Barcode object.
            RaiseEvent BarcodeChanged(Me, e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As _
        System.Windows.Forms.PaintEventArgs)
            ' The base call raises the Paint event before the fill below, so anything Paint
            ' handlers draw in the client area is covered by the gray fill and the barcode.
            MyBase.OnPaint(e)

            ' The whole client area is filled gray first, so anything the barcode draw leaves
            ' untouched shows gray.
            e.Graphics.FillRectangle(Brushes.Gray, _
              0, _
              0, _
              ClientSize.Width, _
              ClientSize.Height)
            ' ClientRectangle widens implicitly to RectangleF. Nothing passes no text-only string.
            _barcode.Draw(e.Graphics, ClientRectangle, _
                          BarcodeDrawFlags.PaintWholeRect, Nothing)
        End Sub


        Private Sub OnPropertyChanged()
            ' Only repaints. It does not raise BarcodeChanged.
            Invalidate()
        End Sub

        <Description("Resets the barcode properties to default values.")> _
        Public Sub ResetProperties()
            ' Only _barcode is reset. MyBase.Font and the MyBase colors are not rewritten here,
            ' but the overridden getters read _barcode, so callers see the barcode's values.
            _barcode.ResetProperties()
        End Sub

        <Description("Generates a barcode image and saves it to a file.")> _
        Public Sub SaveImage(ByVal imageType As Imaging.ImageFormat, _
                             ByVal barcodeWidth As Integer, _
                             ByVal barcodeHeight As Integer, _
                             ByVal isBarWidth As Boolean, _
                             ByVal transparent As Boolean, _
                             ByVal textOnly As String, _
                             ByVal pathFile As String)
            ' Takes the same arguments as MakeImage, except that the last one names a file path
            ' instead of a stream.
            _barcode.SaveImage(imageType, barcodeWidth, barcodeHeight, _
                               isBarWidth, transparent, textOnly, pathFile)
        End Sub

        <Description("Sets the add-on barcode caption")> _
        Public Sub SetAddOnCaption(ByVal caption As Char())
            ' Char array setters like this one forward to _barcode without calling Invalidate. Any
            ' repaint comes only through _barcode's BarcodeChanged event.
            _barcode.SetAddOnCaption(caption)
        End Sub

        <Description("Sets the add-on barcode data.")> _
        Public Sub SetAddOnData(ByVal data As Char())
            _barcode.SetAddOnData(data)
        End Sub

        <Description("Sets the barcode caption")> _
        Public Sub SetCaption(ByVal caption As Char())
            _barcode.SetCaption(caption)
        End Sub

        ''' <summary>
        ''' Shared: forwards to Barcode.SetCopyrightText, not to this control's _barcode.
        ''' EditorBrowsable(Never) hides it from IntelliSense, but it stays public.
        ''' </summary>
        <Description("Sets the copyright text."), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public Shared Sub SetCopyrightText(ByVal text As String)
            MimeVex.Web.UI.Barcodes.Barcode.SetCopyrightText(text)
        End Sub

        <Description("Sets the barcode data.")> _
        Public Sub SetData(ByVal data As Char())
            ' Char array form of setting the Data property. Both write to the same _barcode.
            _barcode.SetData(data)
        End Sub

        <Description("Sets the barcode properties based on the given draw flags.")> _
        Public Sub SetPropertiesFromDrawFlags(ByVal flags As BarcodeDrawFlags)
            ' The reverse of DrawFlagsFromProperties: flags go in, and _barcode's properties are
            ' set from them.
            _barcode.SetPropertiesFromDrawFlags(flags)
        End Sub

        <Description("Do special processing."), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public Shared Function SpecialProcess(ByVal [special] As String) As String
            ' Shared and hidden from IntelliSense. The string passes through, and this control's
            ' _barcode plays no part.
            Return MimeVex.Web.UI.Barcodes.Barcode.SpecialProcess([special])
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub UseDefaultAddOnData()
            ' UseDefaultAddOnData and UseDefaultData forward to _barcode with no arguments and are
            ' hidden from IntelliSense.
            _barcode.UseDefaultAddOnData()
        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub UseDefaultData()
            _barcode.UseDefaultData()
        End Sub


        ''' <summary>
        ''' Read-only properties marked Browsable(False), like this one, are kept out of the
        ''' property grid but stay usable in code.
        ''' </summary>
        <Description("Indicates the actual add-on barcode data corresponding to the add-on barcode image."), _
         Browsable(False), _
         Category("Data")> _
        Public ReadOnly Property ActualAddOnData() As String
            Get
                Return _barcode.ActualAddOnData
            End Get
        End Property

        ''' <summary>
        ''' The three Actual rectangle properties return RectangleF values straight from _barcode.
        ''' The control does not derive them from ClientRectangle.
        ''' </summary>
        <Description("Indicates the actual rectangle occupied by the add-on barcode."), _
         Browsable(False), _
         Category("Layout")> _
        Public ReadOnly Property ActualAddOnRectangle() As RectangleF
            Get
                Return _barcode.ActualAddOnRectangle
            End Get
        End Property

        <Description("Indicates the actual data corresponding to the barcode image."), _
         Browsable(False), _
         Category("Data")> _
        Public ReadOnly Property ActualData() As String
            Get
                ' String form of GetActualData. The getter re-reads _barcode on each call, and the
                ' control keeps no copy of its own.
                Return _barcode.ActualData
            End Get
        End Property

        <Description("Indicates the actual rectangle occupied by the main barcode."), _
         Browsable(False), _
         Category("Layout")> _
        Public ReadOnly Property ActualMainRectangle() As RectangleF
            Get
                Return _barcode.ActualMainRectangle
            End Get
        End Property

        <Description("Indicates the actual rectangle occupied by the entire barcode."), _
         Browsable(False), _
         Category("Layout")> _
        Public ReadOnly Property ActualRectangle() As RectangleF
            Get
                Return _barcode.ActualRectangle
            End Get
        End Property

        ''' <summary>
        ''' Bindable(True) marks the caption as a candidate for data binding, as with Caption and
        ''' Data.
        ''' </summary>
        <Description("Specifies the add-on barcode caption"), _
         Category("Data"), _
         Bindable(True)> _
        Public Property AddOnCaption() As String
            Get
                Return _barcode.AddOnCaption
            End Get
            Set(ByVal Value As String)
                _barcode.AddOnCaption = Value
            End Set
        End Property

        ''' <summary>
        ''' RefreshProperties.All makes the grid re-read every property after AddOnData changes, as
        ''' with Data and BarcodeType.
        ''' </summary>
        <Description("Specifies the add-on barcode data."), _
         Category("Data"), _
         Bindable(True), _
         RefreshProperties(RefreshProperties.All)> _
        Public Property AddOnData() As String
            Get
                Return _barcode.AddOnData
            End Get
            Set(ByVal Value As String)
                _barcode.AddOnData = Value
            End Set
        End Property

        <Description("Indicates whether the barcode add-on data is valid."), _
         Browsable(False), _
         Category("Data")> _
        Public ReadOnly Property AddOnDataInvalid() As Boolean
            Get
                Return _barcode.AddOnDataInvalid
            End Get
        End Property

        <Description("Specifies the position of the add-on barcode caption."), _
         Category("Appearance"), _
         DefaultValue(0)> _
        Public Property AddOnTextPosition() As BarcodeTextPosition
            Get
                Return _barcode.AddOnTextPosition
            End Get
            Set(ByVal Value As BarcodeTextPosition)
                _barcode.AddOnTextPosition = Value
            End Set
        End Property

        <Description("Specifies the background color of the barcode image."), _
         Category("Appearance"), _
         DefaultValue("White")> _
        Public Overrides Property BackColor() As Color
            Get
                ' Reads _barcode, not Control, so a color changed directly on the Barcode object
                ' is what this property reports.
                Return _barcode.BackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                ' The base is set first, so if it throws, _barcode keeps its old color. The getter
                ' reads _barcode, so both must be written to keep Control and barcode in step.
                MyBase.BackColor = Value
                _barcode.BackColor = Value
            End Set
        End Property

        ''' <summary>
        ''' Exposes the wrapped object itself. Setting BackColor, ForeColor or Font through it
        ''' bypasses this control's setters, so the MyBase values fall behind while the getters
        ''' still report _barcode's.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property Barcode() As MimeVex.Web.UI.Barcodes.Barcode
            Get
                Return _barcode
            End Get
        End Property

        ''' <summary>
        ''' DefaultValue tells the designer which value to leave out of generated code and what
        ''' Reset restores, so it must equal the initial BarcodeType of _barcode.
        ''' RefreshProperties.All makes the property grid re-read every property after a change.
        ''' </summary>
        <Description("Specifies the barcode type/symbology."), _
         Category("Barcode"), _
         DefaultValue(BarcodeType.CODE39), _
         RefreshProperties(RefreshProperties.All)> _
        Public Property BarcodeType() As BarcodeType
            Get
                ' The getter and setter forward to _barcode, as with the other read-write
                ' properties below. None of them calls Invalidate itself.
                Return _barcode.BarcodeType
            End Get
            Set(ByVal Value As BarcodeType)
                _barcode.BarcodeType = Value
            End Set
        End Property

        <Description("Specifies the barcode caption"), _
         Category("Data"), _
         Bindable(True)> _
        Public Property Caption() As String
            Get
                Return _barcode.Caption
            End Get
            Set(ByVal Value As String)
                ' Strings set here reach _barcode as given. Any check against the symbology is
                ' left to Barcode.
                _barcode.Caption = Value
            End Set
        End Property

        <Description("Indicates the barcode characteristics."), _
         Browsable(False), _
         Category("Barcode")> _
        Public ReadOnly Property Characteristics() _
               As MimeVex.Web.UI.Barcodes.BarcodeCharacteristics
            Get
                Return _barcode.Characteristics
            End Get
        End Property

        <Description("Indicates the check character(s) of the barcode data."), _
         Category("Data")> _
        Public ReadOnly Property CheckChars() As String
            Get
                ' Has no Browsable attribute, so it appears in the grid as a read-only value,
                ' unlike FullData, which is hidden.
                Return _barcode.CheckChars
            End Get
        End Property

        ''' <summary>
        ''' RefreshProperties.All makes the grid re-read read-only values such as CheckChars and
        ''' DataInvalid after Data is set.
        ''' </summary>
        <Description("Specifies the barcode data."), _
         Category("Data"), _
         Bindable(True), _
         RefreshProperties(RefreshProperties.All)> _
        Public Property Data() As String
            Get
                Return _barcode.Data
            End Get
            Set(ByVal Value As String)
                _barcode.Data = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other read-only status properties, this one is Browsable and shows in the
        ''' grid.
        ''' </summary>
        <Description("Indicates whether the barcode data is valid."), _
         Browsable(True), _
         Category("Data")> _
        Public ReadOnly Property DataInvalid() As Boolean
            Get
                ' Read straight from _barcode each time. Data's RefreshProperties.All is what
                ' keeps the value shown in the grid current.
                Return _barcode.DataInvalid
            End Get
        End Property

        <Description("Indicates the default barcode caption."), _
         Browsable(False), _
         Category("Data")> _
        Public ReadOnly Property DefaultCaption() As String
            Get
                Return _barcode.DefaultCaption
            End Get
        End Property

        <Description("Indicates the default draw flags."), _
         Browsable(False), _
         Category("Appearance")> _
        Public ReadOnly Property DefaultDrawFlags() _
                          As MimeVex.Web.UI.Barcodes.BarcodeDrawFlags
            Get
                Return _barcode.DefaultDrawFlags
            End Get
        End Property

        <Description("Indicates the draw flags corresponding to the current values of the barcode properties."), _
         Browsable(False), _
         Category("Appearance")> _
        Public Overridable ReadOnly Property DrawFlagsFromProperties() _
               As MimeVex.Web.UI.Barcodes.BarcodeDrawFlags
            Get
                ' Overridable, unlike the other properties here, so a derived control can report
                ' different flags. SetPropertiesFromDrawFlags is not overridable and still
                ' forwards to _barcode.
                Return _barcode.DrawFlagsFromProperties
            End Get
        End Property

        <Description("Indicates the default draw flags mask."), _
         Browsable(False), _
         Category("Appearance")> _
        Public ReadOnly Property DrawFlagsMask() As BarcodeDrawFlags
            Get
                Return _barcode.DrawFlagsMask
            End Get
        End Property

        <Description("Specifies the font to use to draw the barcode caption."), _
         Category("Appearance"), _
         DefaultValue("Arial; 9pt")> _
        Public Overrides Property Font() As Font
            Get
                ' Returns _barcode.Font rather than the value Control stored, so the caption font
                ' and the reported font cannot differ.
                Return _barcode.Font
            End Get
            Set(ByVal Value As Font)
                ' Same order as BackColor: the base value is stored before _barcode is changed.
                MyBase.Font = Value
                _barcode.Font = Value
            End Set
        End Property

        <Description("Specifies the color of the barcode bars and caption(s)."), _
         Category("Appearance"), _
         DefaultValue("Black")> _
        Public Overrides Property ForeColor() As Color
            Get
                Return _barcode.ForeColor
            End Get
            Set(ByVal Value As Color)
                ' Same two-step write as BackColor and Font: the base value first, then the
                ' barcode's.
                MyBase.ForeColor = Value
                _barcode.ForeColor = Value
            End Set
        End Property

        <Description("Indicates the complete barcode data including any check character(s)."), _
         Browsable(False), _
         Category("Data")> _
        Public ReadOnly Property FullData() As String
            Get
                Return _barcode.FullData
            End Get
        End Property

        <Description("Specifies the horizontal alignment of the barcode image within the target rectangle."), _
         Category("Appearance"), _
         DefaultValue(BarcodeHorizontalAlignment.Left)> _
        Public Property HorizontalAlignment() As BarcodeHorizontalAlignment
            Get
                Return _barcode.HorizontalAlignment
            End Get
            Set(ByVal Value As BarcodeHorizontalAlignment)
                _barcode.HorizontalAlignment = Value
            End Set
        End Property

        ''' <summary>
        ''' Hidden from designer serialization and from the grid, so a value must be set in code at
        ''' run time.
        ''' </summary>
        <Description("Specifies the inter-character spacing that appies to certain barcode types."), _
         EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Category("Barcode")> _
        Public Property InterCharSpace() As Integer
            Get
                ' Also hidden from IntelliSense, so only code that names the property directly
                ' reads or writes it.
                Return _barcode.InterCharSpace
            End Get
            Set(ByVal Value As Integer)
                _barcode.InterCharSpace = Value
            End Set
        End Property

        ''' <summary>
        ''' Category("Action") groups this property apart from the Appearance and Barcode groups in
        ''' the grid.
        ''' </summary>
        <Description("Specifies the action to take when the barcode data is invalid."), _
         Category("Action"), _
         DefaultValue(InvalidDataAction.DisplayInvalid)> _
        Public Property InvalidDataAction() As InvalidDataAction
            Get
                Return _barcode.InvalidDataAction
            End Get
            Set(ByVal Value As InvalidDataAction)
                _barcode.InvalidDataAction = Value
            End Set
        End Property

        <Description("Specifies by how much to adjust the top caption lower."), _
         EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False), _
         Category("Appearance")> _
        Public Property LowerTopTextBy() As Single
            Get
                ' Like RaiseBottomTextBy below, it is a Single offset kept only in _barcode and
                ' hidden from the grid and from IntelliSense.
                Return _barcode.LowerTopTextBy
            End Get
            Set(ByVal Value As Single)
                _barcode.LowerTopTextBy = Value
            End Set
        End Property

        ''' <summary>
        ''' Read-only and browsable, so the grid shows it. The value comes from _barcode and does
        ''' not depend on the control's size.
        ''' </summary>
        <Description("Indicates the number of modules making up the barcode, a module being the thinnest bar or space width."), _
         Category("Barcode")> _
        Public ReadOnly Property ModuleCount() As Integer
            Get
                Return _barcode.ModuleCount
            End Get
        End Property

        <Description("Specifies the orientation of the barcode image."), _
         Category("Appearance"), _
         DefaultValue(BarcodeOrientation.BottomFacing)> _
        Public Property Orientation() As BarcodeOrientation
            Get
                ' Orientation is read by OnPaint only through _barcode, since the paint call
                ' passes no orientation of its own.
                Return _barcode.Orientation
            End Get
            Set(ByVal Value As BarcodeOrientation)
                _barcode.Orientation = Value
            End Set
        End Property

        <Description("Specifies whether to ensure the bars/spaces of the same width are all rendered with the same number of pixels."), _
         DefaultValue(True), _
         Category("Barcode")> _
        Public Property PixelAligned() As Boolean
            Get
                ' The grid treats True as the default. RetainAspectRatio below is described as
                ' acting when pixel alignment changes the width.
                Return _barcode.PixelAligned
            End Get
            Set(ByVal Value As Boolean)
                _barcode.PixelAligned = Value
            End Set
        End Property

        <Description("Specifies by how much to adjust the bottom caption higher."), _
         EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False), _
         Category("Appearance")> _
        Public Property RaiseBottomTextBy() As Single
            Get
                Return _barcode.RaiseBottomTextBy
            End Get
            Set(ByVal Value As Single)
                _barcode.RaiseBottomTextBy = Value
            End Set
        End Property

        <Description("Specifies whether to adjust proportionally the barcode height when the barcode width is changed due to pixel alignment."), _
         Category("Appearance"), _
         DefaultValue(False)> _
        Public Property RetainAspectRatio() As Boolean
            Get
                Return _barcode.RetainAspectRatio
            End Get
            Set(ByVal Value As Boolean)
                _barcode.RetainAspectRatio = Value
            End Set
        End Property

        <Description("Specifies whether to use a ""*"" to start and end the caption of a Code 39 barcode."), _
         Category("Appearance"), _
         DefaultValue(True)> _
        Public Property ShowCode39StartStop() As Boolean
            Get
                Return _barcode.ShowCode39StartStop
            End Get
            Set(ByVal Value As Boolean)
                _barcode.ShowCode39StartStop = Value
            End Set
        End Property

        <Description("Specifies whether to stretch the barcode caption to fit the full width of the barcode."), _
         Category("Appearance"), _
         DefaultValue(True)> _
        Public Property StretchText() As Boolean
            Get
                ' The grid treats True as the default, so the designer writes this property out
                ' only when it is set to False.
                Return _barcode.StretchText
            End Get
            Set(ByVal Value As Boolean)
                _barcode.StretchText = Value
            End Set
        End Property

        <Description("Specifies the position of the barcode caption."), _
         Category("Appearance"), _
         DefaultValue(BarcodeTextPosition.Below)> _
        Public Property TextPosition() As BarcodeTextPosition
            Get
                Return _barcode.TextPosition
            End Get
            Set(ByVal Value As BarcodeTextPosition)
                _barcode.TextPosition = Value
            End Set
        End Property

        ''' <summary>
        ''' Read-only and hidden from both the grid and IntelliSense. The value comes from _barcode.
        ''' </summary>
        <Description("Indicates whether the trial period has expired."), _
         EditorBrowsable(EditorBrowsableState.Never), _
         Browsable(False), _
         Category("Barcode")> _
        Public ReadOnly Property TrialExpired() As Boolean
            Get
                Return _barcode.TrialExpired
            End Get
        End Property

        <Description("Specifies whether to use a single bar length to draw both the long and short bars."), _
         Category("Appearance"), _
         DefaultValue(False)> _
        Public Property UniBarHeight() As Boolean
            Get
                Return _barcode.UniBarHeight
            End Get
            Set(ByVal Value As Boolean)
                _barcode.UniBarHeight = Value
            End Set
        End Property

        <Description("Specifies whether to use a smaller font to draw the first and last characters of a UPC barcode caption."), _
         Category("Appearance"), _
         DefaultValue(True)> _
        Public Property UpcSmallFont() As Boolean
            Get
                ' The grid treats True as the default, so the designer writes this property out
                ' only when it is set to False.
                Return _barcode.UpcSmallFont
            End Get
            Set(ByVal Value As Boolean)
                _barcode.UpcSmallFont = Value
            End Set
        End Property

        <Description("Specifies the vertical alignment of the barcode image within the target rectangle."), _
         Category("Appearance"), _
         DefaultValue(BarcodeVerticalAlignment.Top)> _
        Public Property VerticalAlignment() As BarcodeVerticalAlignment
            Get
                Return _barcode.VerticalAlignment
            End Get
            Set(ByVal Value As BarcodeVerticalAlignment)
                ' Like every setter here, it stores the value only in _barcode, and the control
                ' keeps no copy of it.
                _barcode.VerticalAlignment = Value
            End Set
        End Property

    End Class

End Namespace

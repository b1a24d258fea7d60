Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace GoWeb

    ''' <summary>
    ''' A styled piece of text. Its bounds follow the measured text; the Alignment spot stays in
    ''' place when the text or font changes.
    ''' </summary>
    <Serializable()> _
    Public Class GoText
        Inherits GoObject

        ''' <summary>
        ''' Each Changed* code is the sub-hint that one property setter passes to Changed.
        ''' ChangeValue matches the same code to put that property back on undo or redo, so every
        ''' new undoable property needs its own code here and a matching case there.
        ''' </summary>
        Public Const ChangedText As Integer = 1501
        Public Const ChangedFamilyName As Integer = 1502
        Public Const ChangedFontSize As Integer = 1503
        Public Const ChangedAlignment As Integer = 1504
        Public Const ChangedTextColor As Integer = 1505
        Public Const ChangedBackgroundColor As Integer = 1506
        Public Const ChangedTransparentBackground As Integer = 1507
        Public Const ChangedBold As Integer = 1508
        Public Const ChangedItalic As Integer = 1509
        Public Const ChangedUnderline As Integer = 1510
        Public Const ChangedMultiline As Integer = 1511
        Public Const ChangedWrapping As Integer = 1512
        Public Const ChangedWrappingWidth As Integer = 1513
        Public Const ChangedBordered As Integer = 1514
        Public Const ChangedStringTrimming As Integer = 1515
        Public Const ChangedRightToLeft As Integer = 1516

        ''' <summary>
        ''' The object is made non-resizable, so its size comes only from the text. RecomputeSize
        ''' then fits the bounds to the measured default text: an empty string is measured as a
        ''' single space in the default font.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Resizable = False
            RecomputeSize()
        End Sub

        Public Shared ReadOnly Property DefaultFontFamilyName() As String
            Get
                Return "Microsoft Sans Serif"
            End Get
        End Property

        Public Shared ReadOnly Property DefaultFontSize() As Single
            Get
                Return 10.0F
            End Get
        End Property

#Region " Properties "

        Public Overridable Property Text() As String
            Get
                Return myText
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as "". MeasureText and Paint can then call Replace on myText
                ' without a null check, and undo records a string rather than Nothing.
                If value Is Nothing Then value = ""
                Dim old As String = myText
                If old <> value Then
                    myText = value
                    ' The old and new strings are recorded before the resize. ChangeValue later
                    ' feeds one of them back through this setter, which resizes again.
                    Changed(ChangedText, 0, old, NullRect, 0, value, NullRect)
                    RecomputeSize()
                End If
            End Set
        End Property

        Public Property FamilyName() As String
            Get
                Return myFamilyName
            End Get
            Set(ByVal value As String)
                Dim old As String = myFamilyName
                If old <> value Then
                    myFamilyName = value
                    ' Clearing the cached Font makes the Font property rebuild it from the new
                    ' family on its next read, so the RecomputeSize below measures with the new
                    ' face.
                    myFont = Nothing
                    Changed(ChangedFamilyName, 0, old, NullRect, 0, value, NullRect)
                    RecomputeSize()
                End If
            End Set
        End Property

        Public Property FontSize() As Single
            Get
                Return myFontSize
            End Get
            Set(ByVal value As Single)
                Dim old As Single = myFontSize
                ' Zero and negative sizes are ignored without notice, so a Font is never built
                ' with a size that is not positive.
                If old <> value AndAlso value > 0 Then
                    myFontSize = value
                    myFont = Nothing
                    ' The single values travel through MakeRect in the rectangle slots of Changed.
                    ' ChangeValue reads them back with e.GetFloat.
                    Changed(ChangedFontSize, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
                    RecomputeSize()
                End If
            End Set
        End Property

        Public Property Bold() As Boolean
            Get
                Return myBold
            End Get
            Set(ByVal value As Boolean)
                If myBold <> value Then
                    myBold = value
                    myFont = Nothing
                    ' The old value can be given as Not value, because the setter only gets here
                    ' when the value really changed.
                    Changed(ChangedBold, 0, Not value, NullRect, 0, value, NullRect)
                    RecomputeSize()
                End If
            End Set
        End Property

        Public Property Italic() As Boolean
            Get
                Return myItalic
            End Get
            Set(ByVal value As Boolean)
                If myItalic <> value Then
                    myItalic = value
                    myFont = Nothing
                    Changed(ChangedItalic, 0, Not value, NullRect, 0, value, NullRect)
                    RecomputeSize()
                End If
            End Set
        End Property

        Public Property Underline() As Boolean
            Get
                Return myUnderline
            End Get
            Set(ByVal value As Boolean)
                If myUnderline <> value Then
                    myUnderline = value
                    myFont = Nothing
                    ' The cached font is dropped so the next paint uses the new style. This setter
                    ' does not call RecomputeSize, so the bounds keep their current size.
                    Changed(ChangedUnderline, 0, Not value, NullRect, 0, value, NullRect)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The font is built lazily and cached in myFont. Family, size, bold, italic and underline
        ''' each clear the cache when they change. myFont is not serialized, so after
        ''' deserialization it is Nothing and is rebuilt here on first use.
        ''' </summary>
        Public ReadOnly Property Font() As Font
            Get
                If myFont Is Nothing Then
                    Dim style As FontStyle = FontStyle.Regular
                    If myBold Then style = style Or FontStyle.Bold
                    If myItalic Then style = style Or FontStyle.Italic
                    If myUnderline Then style = style Or FontStyle.Underline
                    myFont = New Font(myFamilyName, myFontSize, style)
                End If
                Return myFont
            End Get
        End Property

        Public Property TextColor() As Color
            Get
                Return myTextColor
            End Get
            Set(ByVal value As Color)
                Dim old As Color = myTextColor
                ' Colour changes affect only painting, so neither colour setter resizes.
                If old <> value Then
                    myTextColor = value
                    Changed(ChangedTextColor, 0, old, NullRect, 0, value, NullRect)
                End If
            End Set
        End Property

        Public Property BackgroundColor() As Color
            Get
                Return myBackgroundColor
            End Get
            Set(ByVal value As Color)
                Dim old As Color = myBackgroundColor
                If old <> value Then
                    myBackgroundColor = value
                    Changed(ChangedBackgroundColor, 0, old, NullRect, 0, value, NullRect)
                End If
            End Set
        End Property

        Public Property TransparentBackground() As Boolean
            Get
                Return myTransparentBackground
            End Get
            Set(ByVal value As Boolean)
                If myTransparentBackground <> value Then
                    myTransparentBackground = value
                    Changed(ChangedTransparentBackground, 0, Not value, NullRect, 0, value, NullRect)
                End If
            End Set
        End Property

        Public Property Bordered() As Boolean
            Get
                Return myBordered
            End Get
            Set(ByVal value As Boolean)
                If myBordered <> value Then
                    myBordered = value
                    Changed(ChangedBordered, 0, Not value, NullRect, 0, value, NullRect)
                End If
            End Set
        End Property

        ''' <summary>The spot of the bounds that stays put when the text is resized.</summary>
        Public Property Alignment() As Integer
            Get
                ' Alignment sets the horizontal alignment that MakeFormat chooses. It also picks
                ' the anchor spot the Bounds setter keeps fixed. Changing it does not resize by
                ' itself.
                Return myAlignment
            End Get
            Set(ByVal value As Integer)
                Dim old As Integer = myAlignment
                If old <> value Then
                    myAlignment = value
                    ' The integer values go in the integer slots of Changed, so ChangeValue
                    ' restores them with e.GetInt.
                    Changed(ChangedAlignment, old, Nothing, NullRect, value, Nothing, NullRect)
                End If
            End Set
        End Property

        Public Property Multiline() As Boolean
            Get
                Return myMultiline
            End Get
            Set(ByVal value As Boolean)
                If myMultiline <> value Then
                    myMultiline = value
                    Changed(ChangedMultiline, 0, Not value, NullRect, 0, value, NullRect)
                    RecomputeSize()
                End If
            End Set
        End Property

        Public Property Wrapping() As Boolean
            Get
                Return myWrapping
            End Get
            Set(ByVal value As Boolean)
                If myWrapping <> value Then
                    myWrapping = value
                    Changed(ChangedWrapping, 0, Not value, NullRect, 0, value, NullRect)
                    RecomputeSize()
                End If
            End Set
        End Property

        Public Property WrappingWidth() As Single
            Get
                ' The width only takes effect while Wrapping is True. MeasureText then passes it,
                ' at least 1, as the layout width.
                Return myWrappingWidth
            End Get
            Set(ByVal value As Single)
                Dim old As Single = myWrappingWidth
                If old <> value AndAlso value > 0 Then
                    myWrappingWidth = value
                    Changed(ChangedWrappingWidth, 0, Nothing, MakeRect(old), 0, Nothing, MakeRect(value))
                    RecomputeSize()
                End If
            End Set
        End Property

        Public Property StringTrimming() As StringTrimming
            Get
                Return myStringTrimming
            End Get
            Set(ByVal value As StringTrimming)
                Dim old As StringTrimming = myStringTrimming
                If old <> value Then
                    myStringTrimming = value
                    ' The enum is recorded as an Integer, and ChangeValue casts it back to
                    ' StringTrimming.
                    Changed(ChangedStringTrimming, CInt(old), Nothing, NullRect, CInt(value), Nothing, NullRect)
                End If
            End Set
        End Property

        Public Property RightToLeft() As Boolean
            Get
                Return myRightToLeft
            End Get
            Set(ByVal value As Boolean)
                If myRightToLeft <> value Then
                    myRightToLeft = value
                    Changed(ChangedRightToLeft, 0, Not value, NullRect, 0, value, NullRect)
                End If
            End Set
        End Property

#End Region

#Region " Measuring and painting "

        ''' <summary>
        ''' A new StringFormat is built on each call, and callers dispose it with Using. The
        ''' GenericTypographic base drops the default padding. MeasureTrailingSpaces makes trailing
        ''' blanks count toward the width. NoWrap is added unless Multiline or Wrapping is set.
        ''' </summary>
        Private Function MakeFormat() As StringFormat
            Dim sf As New StringFormat(StringFormat.GenericTypographic)
            sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            If Not (myMultiline OrElse myWrapping) Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
            If myRightToLeft Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionRightToLeft
            sf.Trimming = myStringTrimming
            ' Only the horizontal alignment follows the spot. Right-hand spots map to Far and
            ' centred spots to Center. Left spots, NoSpot and any other value map to Near.
            Select Case myAlignment
                Case TopRight, MiddleRight, BottomRight
                    sf.Alignment = StringAlignment.Far
                Case TopCenter, Middle, BottomCenter
                    sf.Alignment = StringAlignment.Center
                Case Else
                    sf.Alignment = StringAlignment.Near
            End Select
            Return sf
        End Function

        ''' <summary>The size the text needs with the current font and wrapping.</summary>
        Public Function MeasureText() As SizeF
            Dim s As String = myText
            ' A single-line text has each line break replaced by a space, so "a" CR LF "b" is
            ' measured as "a  b". Paint makes the same replacement, so drawing matches measuring.
            If Not myMultiline Then s = s.Replace(ControlChars.Cr, " "c).Replace(ControlChars.Lf, " "c)
            ' An empty text is measured as one space, so the object keeps a usable height and
            ' width and does not collapse to nothing.
            If s.Length = 0 Then s = " "
            ' One 1x1 bitmap and its Graphics are shared by every GoText and created on the first
            ' measurement. The lock makes concurrent measurements take turns on that shared
            ' Graphics.
            SyncLock myMeasureLock
                If myMeasureGraphics Is Nothing Then
                    myMeasureBitmap = New Bitmap(1, 1)
                    myMeasureGraphics = Graphics.FromImage(myMeasureBitmap)
                End If
                Using sf As StringFormat = MakeFormat()
                    ' Without wrapping, 100000 serves as an effectively unlimited layout width, so
                    ' the text stays on its own lines.
                    Dim w As Integer = If(myWrapping, CInt(Math.Max(1, myWrappingWidth)), 100000)
                    Dim sz As SizeF = myMeasureGraphics.MeasureString(s, Font, w, sf)
                    ' The height is never less than one line of the font. This matters when
                    ' MeasureString returns a smaller height.
                    Dim h As Single = Math.Max(sz.Height, Font.GetHeight())
                    ' Two units are added to the width, and both sides are rounded up. For
                    ' example, a measured 37.3 x 15.2 becomes 40 x 16 when the font height is at
                    ' most 15.2. Paint's border reaches one unit past each side, matching these 2
                    ' extra units.
                    Return New SizeF(CSng(Math.Ceiling(sz.Width + 2)), CSng(Math.Ceiling(h)))
                End Using
            End SyncLock
        End Function

        ''' <summary>The size always follows the measured text; the Alignment spot of the given rectangle is kept.</summary>
        Public Overrides Property Bounds() As RectangleF
            Get
                Return MyBase.Bounds
            End Get
            Set(ByVal value As RectangleF)
                ' While Initializing, the given rectangle is taken as it is. RecomputeSize also
                ' does nothing in that state.
                If Not Initializing Then
                    Dim sz As SizeF = MeasureText()
                    If value.Size <> sz Then
                        ' NoSpot is treated as TopLeft. p is the anchor spot on the requested
                        ' rectangle. q is the same spot on a rectangle of the measured size at the
                        ' origin. Placing the result at p - q puts its spot exactly on p. For
                        ' example, if BottomRight's spot is the bottom-right corner, a request of
                        ' (10,20,50,30) measured at 40x16 gives p=(60,50) and q=(40,16), so the
                        ' result is (20,34,40,16).
                        Dim spot As Integer = If(myAlignment = NoSpot, TopLeft, myAlignment)
                        Dim p As PointF = SpotOfRect(value, spot)
                        Dim q As PointF = SpotOfRect(New RectangleF(0, 0, sz.Width, sz.Height), spot)
                        value = New RectangleF(p.X - q.X, p.Y - q.Y, sz.Width, sz.Height)
                    End If
                End If
                ' The base setter is always called, even when the size already matched, so any
                ' position change still goes through.
                MyBase.Bounds = value
            End Set
        End Property

        ''' <summary>
        ''' The current bounds are assigned back through the overridden setter. This resizes them to
        ''' the measured text while keeping the Alignment spot fixed. Each setter that can change
        ''' the measured size calls this after recording its change.
        ''' </summary>
        Private Sub RecomputeSize()
            If Initializing Then Return
            Bounds = MyBase.Bounds
        End Sub

        Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
            Dim r As RectangleF = Bounds
            ' A background is filled only when TransparentBackground is off and the colour is not
            ' Color.Empty. With the default of True, the white default colour is never painted.
            If Not myTransparentBackground AndAlso myBackgroundColor <> Color.Empty Then
                Using b As New SolidBrush(myBackgroundColor)
                    g.FillRectangle(b, r)
                End Using
            End If
            If myBordered Then
                Using p As New Pen(myTextColor)
                    ' The border is drawn in the text colour, one unit wider on each side than the
                    ' bounds. This uses the 2 units of extra width that MeasureText adds.
                    g.DrawRectangle(p, r.X - 1, r.Y, r.Width + 2, r.Height)
                End Using
            End If
            Dim s As String = myText
            If Not myMultiline Then s = s.Replace(ControlChars.Cr, " "c).Replace(ControlChars.Lf, " "c)
            Using sf As StringFormat = MakeFormat()
                ' The shadow is drawn first, offset by the view's shadow offset, so the real text
                ' is painted over it.
                If Shadowed Then
                    Dim off As SizeF = GetShadowOffset(view)
                    g.DrawString(s, Font, GetShadowBrush(view), New RectangleF(r.X + off.Width, r.Y + off.Height, r.Width, r.Height), sf)
                End If
                Using b As New SolidBrush(myTextColor)
                    g.DrawString(s, Font, b, r, sf)
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' undo picks the old or the new recorded value. Each value goes through its public setter,
        ''' so the font cache, the size and a fresh Changed record follow as usual. Sub-hints not
        ''' listed are passed to the base class.
        ''' </summary>
        Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
            Select Case e.SubHint
                Case ChangedText
                    Text = CStr(e.GetValue(undo))
                Case ChangedFamilyName
                    FamilyName = CStr(e.GetValue(undo))
                Case ChangedFontSize
                    FontSize = e.GetFloat(undo)
                Case ChangedAlignment
                    Alignment = e.GetInt(undo)
                Case ChangedTextColor
                    TextColor = CType(e.GetValue(undo), Color)
                Case ChangedBackgroundColor
                    BackgroundColor = CType(e.GetValue(undo), Color)
                Case ChangedTransparentBackground
                    TransparentBackground = CBool(e.GetValue(undo))
                Case ChangedBold
                    Bold = CBool(e.GetValue(undo))
                Case ChangedItalic
                    Italic = CBool(e.GetValue(undo))
                Case ChangedUnderline
                    Underline = CBool(e.GetValue(undo))
                Case ChangedMultiline
                    Multiline = CBool(e.GetValue(undo))
                Case ChangedWrapping
                    Wrapping = CBool(e.GetValue(undo))
                Case ChangedWrappingWidth
                    WrappingWidth = e.GetFloat(undo)
                Case ChangedBordered
                    Bordered = CBool(e.GetValue(undo))
                Case ChangedStringTrimming
                    StringTrimming = CType(e.GetInt(undo), StringTrimming)
                Case ChangedRightToLeft
                    RightToLeft = CBool(e.GetValue(undo))
                Case Else
                    MyBase.ChangeValue(e, undo)
            End Select
        End Sub

        Public Overrides Function CopyObject(ByVal env As GoCopyDictionary) As GoObject
            ' If this object was already copied during this copy operation, that copy is returned.
            ' This keeps an object shared by several parents to a single copy.
            Dim done As GoObject = TryCast(env(Me), GoObject)
            If done IsNot Nothing Then Return done
            Dim c As GoText = CType(MyBase.CopyObject(env), GoText)
            ' The copy's font cache is cleared, so the copy builds its own Font through the Font
            ' property on first use.
            c.myFont = Nothing
            Return c
        End Function

#End Region

        Private myText As String = ""
        Private myFamilyName As String = DefaultFontFamilyName
        Private myFontSize As Single = DefaultFontSize
        Private myBold As Boolean
        Private myItalic As Boolean
        Private myUnderline As Boolean
        <NonSerialized()> _
        Private myFont As Font
        Private myTextColor As Color = Color.Black
        Private myBackgroundColor As Color = Color.White
        ''' <summary>
        ''' The background starts transparent, so the white default colour shows only after this is
        ''' turned off.
        ''' </summary>
        Private myTransparentBackground As Boolean = True
        Private myBordered As Boolean
        Private myAlignment As Integer = TopLeft
        Private myMultiline As Boolean
        Private myWrapping As Boolean
        ''' <summary>
        ''' The default width of 150 is used only when Wrapping is turned on.
        ''' </summary>
        Private myWrappingWidth As Single = 150
        Private myStringTrimming As StringTrimming = StringTrimming.None
        Private myRightToLeft As Boolean
        ''' <summary>
        ''' These shared fields belong to the class, not to each object. They are used only inside
        ''' MeasureText under myMeasureLock.
        ''' </summary>
        Private Shared myMeasureLock As New Object()
        Private Shared myMeasureBitmap As Bitmap
        Private Shared myMeasureGraphics As Graphics
    End Class

    ''' <summary>A note that a tree layout places beside the node it observes.</summary>
    <Serializable()> _
    Public Class GoComment
        Inherits GoText

        ''' <summary>
        ''' Each setter runs as it would for a caller: it records a change, and Multiline also
        ''' resizes the comment for its text.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Multiline = True
            Bordered = True
            TransparentBackground = False
            BackgroundColor = Color.LemonChiffon
        End Sub
    End Class

End Namespace

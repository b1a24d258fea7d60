' Builds a gauge from four children, a background, a label, a scale and an indicator, made by
' overridable factory methods and kept in that stacking order. LayoutChildren fits the background
' to the group, shrinks it by the margins for the scale and indicator, and places the label using
' two spot numbers; setters that affect layout rerun it. The indicator is bound to the meter's
' scale at construction, on copy and whenever the scale is replaced. Many properties simply
' forward to the scale, the indicator or the background. MultipleIndicatorMeter adds a list of
' indicators whose inserts, removals and replacements are recorded for undo.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Collections

Namespace GoWeb.Instruments
'*********************************************************
'''<summary>
''' A group that shows an indicator on a graduated scale, with a background and a label
''' </summary>
<Serializable()> _
Public Class Meter
    Inherits GoGroup

    ''' <summary>
    ''' Sub-hints for Changed, each routed back to its setter by ChangeValue. MultipleIndicatorMeter
    ''' uses 14101 to 14103, so these must not clash with those.
    ''' </summary>
    Public Const ChangedBackground As Integer = 14001    'constant shared by Background property
    Public Const ChangedBottomRightMargin As Integer = 14006    'constant shared by BottomRightMargin property
    Public Const ChangedIndicator As Integer = 14003    'constant shared by Indicator property
    Public Const ChangedLabel As Integer = 14002     'constant shared by Label property
    Public Const ChangedLabelRelativeSpot As Integer = 14009     'constant shared by LabelRelativeSpot property
    Public Const ChangedLabelSpot As Integer = 14008     'constant shared by LabelSpot property
    Public Const ChangedScale As Integer = 14004     'constant shared by Scale property
    Public Const ChangedTopLeftMargin As Integer = 14005     'constant shared by TopLeftMargin property
    Public Const ChangedOrientation As Integer = 14007    'constant shared by Orientation property

    '*********************************************************
    'fields
    '*********************************************************
    Private myBack As GoObject
    ''' <summary>
    ''' Space kept between the background's edges and the rectangle given to the scale and
    ''' indicator; each axis applies it only when it fits.
    ''' </summary>
    Private myBottomRightMargin As New SizeF(10.0F, 10.0F)
    Private myIndicator As Indicator
    Private myLabel As GoText
    ''' <summary>
    ''' Spot numbers handed to SetSpotLocation when placing the label.
    ''' </summary>
    Private myLabelRelativeSpot As Int32 = 128
    Private myLabelSpot As Int32 = 128
    Private myOrientation As Orientation
    Private myScale As GraduatedScale
    Private myTopLeftMargin As New SizeF(10.0F, 10.0F)

    '*********************************************************
    'constructors
    '*********************************************************
    Public Sub New()
        MyBase.New()
        ' Makes LayoutChildren return at once while the children are created and added; layout
        ' then runs once at the end.
        Initializing = True

        ' The base factories for the scale and indicator return Nothing, so a plain Meter gets
        ' only a background and a label unless a subclass overrides them.
        myBack = CreateBackground()
        myLabel = CreateLabel()
        myScale = CreateScale()
        myIndicator = CreateIndicator()

        ' The add order sets the stacking: background at the bottom, then label and scale, with
        ' the indicator on top. The replacement setters keep this order through InsertBefore and
        ' InsertAfter.
        Add(myBack)
        Add(myLabel)
        Add(myScale)
        Add(myIndicator)
        'ensure that Indicator is always using the same scale
        If myIndicator IsNot Nothing Then
            myIndicator.Scale = Me.Scale
        End If

        Initializing = False
        LayoutChildren(Nothing)

    End Sub

    '*********************************************************
    'methods
    '*********************************************************
    Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
        ' Each hint is reapplied through its setter, so replacement and relayout run again.
        ' Integer hints read GetInt and margins read GetSize, matching how their setters call
        ' Changed.
        Select Case e.SubHint
            Case ChangedBackground
                Background = CType(e.GetValue(undo), GoObject)
                Return
            Case ChangedLabel
                Label = CType(e.GetValue(undo), GoText)
                Return
            Case ChangedIndicator
                Indicator = CType(e.GetValue(undo), Indicator)
                Return
            Case ChangedScale
                Scale = CType(e.GetValue(undo), GraduatedScale)
                Return
            Case ChangedTopLeftMargin
                TopLeftMargin = e.GetSize(undo)
                Return
            Case ChangedBottomRightMargin
                BottomRightMargin = e.GetSize(undo)
                Return
            Case ChangedOrientation
                Orientation = CType(e.GetInt(undo), Orientation)
                Return
            Case ChangedLabelSpot
                LabelSpot = e.GetInt(undo)
                Return
            Case ChangedLabelRelativeSpot
                LabelRelativeSpot = e.GetInt(undo)
                Return
        End Select
        MyBase.ChangeValue(e, undo)
    End Sub

    Protected Overrides Sub CopyChildren(ByVal newgroup As GoGroup, ByVal env As GoCopyDictionary)
        ' After the base copies the children, the copy's fields still point at this meter's
        ' objects. Each one is swapped for its counterpart from env, and the copied indicator is
        ' bound to the copied scale.
        MyBase.CopyChildren(newgroup, env)
        Dim newmeter As Meter = CType(newgroup, Meter)
        newmeter.myBack = CType(env.Item(myBack), GoObject)
        newmeter.myLabel = CType(env.Item(myLabel), GoText)
        newmeter.myScale = CType(env.Item(myScale), GraduatedScale)
        newmeter.myIndicator = CType(env.Item(myIndicator), Indicator)
        If newmeter.myIndicator IsNot Nothing Then
            newmeter.myIndicator.Scale = newmeter.myScale
        End If
    End Sub

    Protected Overridable Function CreateBackground() As GoObject
        Dim rect As New GoRectangle
        rect.Selectable = False
        rect.Brush = New SolidBrush(Color.LightGray)
        ' Set on the background because it is the SelectionObject, which the meter's
        ' ResizesRealtime forwards to.
        rect.ResizesRealtime = True
        Return rect
    End Function

    Protected Overridable Function CreateIndicator() As Indicator
        Return Nothing
    End Function

    Protected Overridable Function CreateLabel() As GoText
        Dim text As New GoText
        text.Selectable = False
        Dim name As String = Me.GetType.ToString
        ' The default caption is the short type name, so "MimeVex.GoWeb.Instruments.Meter" gives
        ' "Meter". A name without a dot is kept whole because LastIndexOf returns -1.
        text.Text = name.Remove(0, name.LastIndexOf(".") + 1)
        Return text
    End Function

    Protected Overridable Function CreateScale() As GraduatedScale
        Return Nothing
    End Function

    Public Overrides Sub LayoutChildren(ByVal childchanged As GoObject)
        ' Every child position derives from the background, so there is no layout without one, nor
        ' during construction.
        If Initializing OrElse Background Is Nothing Then Return
        ' Nothing means a full layout, in which the background also takes the group's bounds.
        If childchanged Is Nothing Then
            Background.Bounds = Bounds
        End If
        ' A change to any other child leaves the layout alone.
        If childchanged Is Nothing OrElse childchanged Is Background Then
            Dim m1 As SizeF = TopLeftMargin
            Dim m2 As SizeF = BottomRightMargin
            Dim rect As RectangleF = Background.Bounds
            ' Margins are applied per axis, only if the space exceeds both margins together.
            ' Example: a 100 × 15 background with 10 × 10 margins moves X by 10 and gives width
            ' 80. Height stays 15 because 15 is not more than 20.
            If rect.Width > m1.Width + m2.Width Then
                rect.X += m1.Width
                rect.Width -= (m1.Width + m2.Width)
            End If
            If rect.Height > m1.Height + m2.Height Then
                rect.Y += m1.Height
                rect.Height -= (m1.Height + m2.Height)
            End If
            'set child positions
            If Scale IsNot Nothing Then Scale.Bounds = rect
            If Indicator IsNot Nothing Then Indicator.Bounds = rect
            ' The label is placed against the background, not the inner rectangle, so the margins
            ' do not move it.
            If Label IsNot Nothing Then Label.SetSpotLocation(LabelRelativeSpot, Background, LabelSpot)
        End If
    End Sub

    Public Overrides Sub Remove(ByVal obj As GoObject)
        ' Clearing the matching field stops Background, Label, Scale and Indicator from returning
        ' an object no longer in the group. The replacement setters rely on this when they call
        ' Remove.
        MyBase.Remove(obj)
        If obj Is myBack Then
            myBack = Nothing

        ElseIf obj Is myLabel Then
            myLabel = Nothing

        ElseIf obj Is myScale Then
            myScale = Nothing

        ElseIf obj Is myIndicator Then
            myIndicator = Nothing

        End If
    End Sub

    '*********************************************************
    'properties
    '*********************************************************
    Public Overridable Property Background() As GoObject
        Get
            Return myBack
        End Get
        Set(ByVal value As GoObject)
            Dim old As GoObject = myBack
            If old Is value Then Return
            'replace

            If old IsNot Nothing Then
                ' Remove also clears myBack through the override above before the new value is
                ' stored.
                Remove(myBack)
            End If
            myBack = value
            If value IsNot Nothing Then
                ' Inserted before the first child so that the background stays at the bottom of
                ' the stacking order.
                InsertBefore(First, value)
            End If

            Changed(ChangedBackground, 0, old, GoObject.NullRect, 0, value, GoObject.NullRect)
            'make sure previous one's settings are copied over to new object
            If old IsNot Nothing AndAlso value IsNot Nothing Then
                ' The meter's Shadowed, Resizable, Reshapable and ResizesRealtime forward to the
                ' background. Without this carry-over, the meter would lose those settings
                ' whenever its background is swapped.
                value.Shadowed = old.Shadowed
                value.Resizable = old.Resizable
                value.Reshapable = old.Reshapable
                value.ResizesRealtime = old.ResizesRealtime
            End If
        End Set
    End Property

    Public Overridable Property BottomRightMargin() As SizeF
        Get
            Return myBottomRightMargin
        End Get
        Set(ByVal value As SizeF)
            Dim old As SizeF = myBottomRightMargin
            If old <> value Then
                myBottomRightMargin = value

                ' Passed in Changed's rectangle slots through MakeRect, matching GetSize in
                ' ChangeValue. A full relayout follows because the inner rectangle depends on the
                ' margin.
                Changed(ChangedBottomRightMargin, 0, Nothing, GoObject.MakeRect(old), 0, Nothing, GoObject.MakeRect(value))
                LayoutChildren(Nothing)
            End If
        End Set
    End Property

    Public Property Controllable() As Boolean
        Get
            ' Forwards to the indicator, so an Indicator must be present; the same holds for
            ' QuantizeBase, Quantized, QuantizeUnit and Value below.
            Return Indicator.ActionEnabled
        End Get
        Set(ByVal value As Boolean)
            Indicator.ActionEnabled = value
        End Set
    End Property

    Public Overridable Property Indicator() As Indicator
        Get
            Return myIndicator
        End Get
        Set(ByVal value As Indicator)
            Dim old As Indicator = myIndicator
            If old Is value Then Return
            'replace
            If old IsNot Nothing Then Remove(old)

            myIndicator = value
            If value IsNot Nothing Then
                ' Placed just above the scale so that it draws over it.
                InsertAfter(Scale, value)
            End If
            Changed(ChangedIndicator, 0, old, GoObject.NullRect, 0, value, GoObject.NullRect)
            'make sure previous one's settings are copied over to new object
            'also must make sure that both indicator and scale have same scale
            If old IsNot Nothing AndAlso value IsNot Nothing Then
                ' A new indicator without a scale takes the old indicator's scale. One that
                ' already has a scale keeps it, even if it differs from the meter's.
                If old.Scale IsNot Nothing AndAlso value.Scale Is Nothing Then
                    value.Scale = old.Scale
                End If
            End If
        End Set
    End Property

    Public Overridable Property Label() As GoText
        Get
            Return myLabel
        End Get
        Set(ByVal value As GoText)
            Dim old As GoText = myLabel
            If old Is value Then Return
            'replace
            If old IsNot Nothing Then Remove(myLabel)
            myLabel = value
            If value IsNot Nothing Then
                ' Placed just above the background and below the scale.
                InsertAfter(Background, value)
            End If
            Changed(ChangedLabel, 0, old, GoObject.NullRect, 0, value, GoObject.NullRect)
        End Set
    End Property

    Public Overridable Property LabelRelativeSpot() As Int32
        Get
            Return myLabelRelativeSpot
        End Get
        Set(ByVal value As Int32)
            Dim old As Int32 = myLabelRelativeSpot
            If old <> value Then
                myLabelRelativeSpot = value

                ' Spot numbers go in Changed's integer slots and are read back with GetInt. Layout
                ' reruns with Background as the changed child, which repositions the children
                ' inside it without resetting its bounds.
                Changed(ChangedLabelRelativeSpot, old, Nothing, GoObject.NullRect, value, Nothing, GoObject.NullRect)
                LayoutChildren(Background)
            End If
        End Set
    End Property

    Public Overridable Property LabelSpot() As Int32
        Get
            Return myLabelSpot
        End Get
        Set(ByVal value As Int32)
            Dim old As Int32 = myLabelSpot
            If old <> value Then
                myLabelSpot = value

                Changed(ChangedLabelSpot, old, Nothing, GoObject.NullRect, value, Nothing, GoObject.NullRect)
                LayoutChildren(Background)
            End If
        End Set
    End Property

    Public Property Maximum() As Double
        Get
            ' Forwards to the scale, so a Scale must be present; the same holds for the ScaleLabel
            ' and Tick properties below.
            Return Scale.Maximum
        End Get
        Set(ByVal value As Double)
            Scale.Maximum = value
        End Set
    End Property

    Public Property Minimum() As Double
        Get
            Return Scale.Minimum
        End Get
        Set(ByVal value As Double)
            Scale.Minimum = value
        End Set
    End Property

    Public Overridable Property Orientation() As Orientation
        Get
            Return myOrientation
        End Get
        Set(ByVal value As Orientation)
            Dim old As Orientation = myOrientation
            If old <> value Then
                myOrientation = value

                ' The enum is cast to Integer for Changed's integer slots and cast back in
                ' ChangeValue.
                Changed(ChangedOrientation, CType(old, Integer), Nothing, GoObject.NullRect, CType(value, Integer), Nothing, GoObject.NullRect)
                LayoutChildren(Nothing)
            End If
        End Set
    End Property

    Public Property QuantizeBase() As Double
        Get
            Return Indicator.QuantizeBase
        End Get
        Set(ByVal value As Double)
            Indicator.QuantizeBase = value
        End Set
    End Property

    Public Property Quantized() As Boolean
        Get
            Return Indicator.Quantized
        End Get
        Set(ByVal value As Boolean)
            Indicator.Quantized = value
        End Set
    End Property

    Public Property QuantizeUnit() As Double
        Get
            Return Indicator.QuantizeUnit
        End Get
        Set(ByVal value As Double)
            Indicator.QuantizeUnit = value
        End Set
    End Property

    Public Overrides Property Reshapable() As Boolean
        Get
            ' Forwarded to the SelectionObject, which is the background whenever one exists, so
            ' the meter's flag and the background's flag are the same setting. Resizable,
            ' ResizesRealtime and Shadowed follow the same pattern.
            If SelectionObject IsNot Me Then
                Return SelectionObject.Reshapable
            End If
            Return MyBase.Reshapable
        End Get
        Set(ByVal value As Boolean)
            If SelectionObject IsNot Me Then
                SelectionObject.Reshapable = value
            Else
                MyBase.Reshapable = value
            End If
        End Set
    End Property

    Public Overrides Property Resizable() As Boolean
        Get
            If SelectionObject IsNot Me Then
                Return SelectionObject.Resizable
            End If
            Return MyBase.Resizable
        End Get
        Set(ByVal value As Boolean)
            If SelectionObject IsNot Me Then
                SelectionObject.Resizable = value
            Else
                MyBase.Resizable = value
            End If
        End Set
    End Property

    Public Overrides Property ResizesRealtime() As Boolean
        Get
            If SelectionObject IsNot Me Then
                Return SelectionObject.ResizesRealtime
            End If
            Return MyBase.ResizesRealtime
        End Get
        Set(ByVal value As Boolean)
            If SelectionObject IsNot Me Then
                SelectionObject.ResizesRealtime = value
            Else
                MyBase.ResizesRealtime = value
            End If
        End Set
    End Property

    Public Overridable Property Scale() As GraduatedScale
        Get
            Return myScale
        End Get
        Set(ByVal value As GraduatedScale)
            Dim old As GraduatedScale = myScale
            If old Is value Then Return
            If old IsNot Nothing Then Remove(old)
            myScale = value
            If value IsNot Nothing Then
                ' Placed just above the label, which keeps the indicator, inserted after the
                ' scale, on top.
                InsertAfter(Label, value)
            End If
            Changed(ChangedScale, 0, old, GoObject.NullRect, 0, value, GoObject.NullRect)
            'also must make sure that both indicator and scale have same scale
            If Indicator IsNot Nothing Then
                ' Nothing is passed on as well when the scale is removed. In
                ' MultipleIndicatorMeter, Indicator is the first list entry, so only that
                ' indicator is rebound here.
                Indicator.Scale = value
            End If
        End Set
    End Property

    Public Property ScaleLabelDistance() As Single
        Get
            Return Scale.LabelDistance
        End Get
        Set(ByVal value As Single)
            Scale.LabelDistance = value
        End Set
    End Property

    Public Property ScaleLabelFormat() As String
        Get
            Return Scale.LabelFormat
        End Get
        Set(ByVal value As String)
            Scale.LabelFormat = value
        End Set
    End Property

    Public Property ScaleLabelFrequency() As Integer
        Get
            Return Scale.LabelFrequency
        End Get
        Set(ByVal value As Integer)
            Scale.LabelFrequency = value
        End Set
    End Property

    Public Property ScaleLabelStyle() As GraduatedScaleLabelStyle
        Get
            Return Scale.LabelStyle
        End Get
        Set(ByVal value As GraduatedScaleLabelStyle)
            Scale.LabelStyle = value
        End Set
    End Property

    Public Overrides ReadOnly Property SelectionObject() As GoObject
        Get
            If Background IsNot Nothing Then
                ' The forwarding properties in this class act on this object, so they reach the
                ' background whenever one is present.
                Return Background
            End If
            Return Me
        End Get
    End Property

    Public Overrides Property Shadowed() As Boolean
        Get
            If SelectionObject IsNot Me Then
                Return SelectionObject.Shadowed
            End If
            Return MyBase.Shadowed
        End Get
        Set(ByVal value As Boolean)
            If SelectionObject IsNot Me Then
                SelectionObject.Shadowed = value
            Else
                MyBase.Shadowed = value
            End If
        End Set
    End Property

    Public Property TickBase() As Double
        Get
            Return Scale.TickBase
        End Get
        Set(ByVal value As Double)
            Scale.TickBase = value
        End Set
    End Property

    Public Property TickColor() As Color
        Get
            Return Scale.TickColor
        End Get
        Set(ByVal value As Color)
            Scale.TickColor = value
        End Set
    End Property

    Public Property TickLabels() As Boolean
        Get
            Return Scale.TickLabels
        End Get
        Set(ByVal value As Boolean)
            Scale.TickLabels = value
        End Set
    End Property

    Public Property TickLengthLeft() As Single
        Get
            Return Scale.TickLengthLeft
        End Get
        Set(ByVal value As Single)
            Scale.TickLengthLeft = value
        End Set
    End Property

    Public Property TickLengthRight() As Single
        Get
            Return Scale.TickLengthRight
        End Get
        Set(ByVal value As Single)
            Scale.TickLengthRight = value
        End Set
    End Property

    Public Property TickMajorFrequency() As Integer
        Get
            Return Scale.TickMajorFrequency
        End Get
        Set(ByVal value As Integer)
            Scale.TickMajorFrequency = value
        End Set
    End Property

    Public Property TickMajorLengthRatio() As Single
        Get
            Return Scale.TickMajorLengthRatio
        End Get
        Set(ByVal value As Single)
            Scale.TickMajorLengthRatio = value
        End Set
    End Property

    Public Property TickMajorWidth() As Single
        Get
            Return Scale.TickMajorWidth
        End Get
        Set(ByVal value As Single)
            Scale.TickMajorWidth = value
        End Set
    End Property

    Public Property TickUnit() As Double
        Get
            Return Scale.TickUnit
        End Get
        Set(ByVal value As Double)
            Scale.TickUnit = value
        End Set
    End Property

    Public Property TickWidth() As Single
        Get
            Return Scale.TickWidth
        End Get
        Set(ByVal value As Single)
            Scale.TickWidth = value
        End Set
    End Property

    Public Overridable Property TopLeftMargin() As SizeF
        Get
            Return myTopLeftMargin
        End Get
        Set(ByVal value As SizeF)
            Dim old As SizeF = myTopLeftMargin
            If old <> value Then
                myTopLeftMargin = value

                Changed(ChangedTopLeftMargin, 0, Nothing, GoObject.MakeRect(old), 0, Nothing, GoObject.MakeRect(value))
                LayoutChildren(Nothing)
            End If
        End Set
    End Property

    Public Property Value() As Double
        Get
            ' Goes through the indicator's setter, so the value is clamped and quantized there.
            Return Indicator.Value
        End Get
        Set(ByVal value As Double)
            Indicator.Value = value
        End Set
    End Property

End Class 'Meter

'*********************************************************
''' <summary>
''' A meter that can display multiple indicators on one scale
''' </summary>
<Serializable()> _
Public Class MultipleIndicatorMeter
    Inherits Meter

    ''' <summary>
    ''' Recorded by InsertIndicator, RemoveIndicator and SetIndicator; ChangeValue replays them
    ''' against the list only.
    ''' </summary>
    Public Const InsertedIndicator As Integer = 14101
    Public Const RemovedIndicator As Integer = 14102
    Public Const ReplacedIndicator As Integer = 14103
    ''' <summary>
    ''' Ordered indicators; index 0 is what the Indicator property exposes.
    ''' </summary>
    Private myIndicators As New ArrayList

    '*******************************************************************
    ' * Methods
    '*******************************************************************

    Public Sub AddIndicator(ByVal ind As Indicator)
        InsertIndicator(IndicatorCount, ind)
    End Sub

    Public Overrides Sub ChangeValue(ByVal e As GoChangedEventArgs, ByVal undo As Boolean)
        ' An insert stores its index in NewInt and a removal in OldInt. Undo of an insert removes
        ' at NewInt, and redo of a removal removes at OldInt. Replacements write the old or new
        ' indicator back at its index.
        Select Case e.SubHint
            Case InsertedIndicator
                If undo Then
                    myIndicators.RemoveAt(e.NewInt)
                Else
                    myIndicators.Insert(e.NewInt, e.NewValue)
                End If
                Return
            Case RemovedIndicator
                If undo Then
                    myIndicators.Insert(e.OldInt, e.OldValue)
                Else
                    myIndicators.RemoveAt(e.OldInt)
                End If
                Return
            Case ReplacedIndicator
                If undo Then
                    myIndicators.Item(e.OldInt) = e.OldValue
                Else
                    myIndicators.Item(e.NewInt) = e.NewValue
                End If
                Return
        End Select
        MyBase.ChangeValue(e, undo)
    End Sub

    Protected Overrides Sub CopyChildren(ByVal newgroup As GoGroup, ByVal env As GoCopyDictionary)
        MyBase.CopyChildren(newgroup, env)
        ' The copy gets a fresh list holding the copies of this meter's indicators, each bound to
        ' the copied scale. Entries with no counterpart in env are left out.
        Dim newdial As MultipleIndicatorMeter = CType(newgroup, MultipleIndicatorMeter)
        newdial.myIndicators = New ArrayList
        Dim i As Integer
        Dim len As Integer = IndicatorCount
        For i = 0 To len - 1
            Dim oldIndicator As Indicator = CType(myIndicators.Item(i), Indicator)
            If oldIndicator IsNot Nothing Then
                Dim newindicator As Indicator = CType(env.Item(oldIndicator), Indicator)
                If newindicator IsNot Nothing Then
                    newindicator.Scale = CType(newdial.Scale, IGraduatedScale)
                    newdial.myIndicators.Add(newindicator)
                End If
            End If
        Next i
    End Sub

    Public Overridable Function GetIndicator(ByVal index As Integer) As Indicator
        ' The list is checked for Nothing because the base constructor calls LayoutChildren, which
        ' reads Indicator and therefore this method, before this class's field initializer has
        ' created the list. An out-of-range index returns Nothing.
        If myIndicators IsNot Nothing AndAlso index >= 0 AndAlso index < myIndicators.Count Then
            Return CType(myIndicators.Item(index), Indicator)
        End If
        Return Nothing
    End Function

    Public Overridable Sub InsertIndicator(ByVal index As Integer, ByVal ind As Indicator)
        ' Ignores Nothing, an index outside 0..Count, and an indicator already listed. Example:
        ' with two indicators, index 2 appends and index 3 is ignored.
        If ind Is Nothing OrElse index < 0 OrElse index > myIndicators.Count OrElse myIndicators.Contains(ind) Then Return
        If index = myIndicators.Count Then
            myIndicators.Add(ind)
        Else
            myIndicators.Insert(index, ind)
        End If
        Add(ind)
        ' The insertion index goes in NewInt, where ChangeValue reads it for undo and redo.
        Changed(InsertedIndicator, 0, Nothing, GoObject.NullRect, index, ind, GoObject.NullRect)
    End Sub

    Public Overrides Sub Remove(ByVal obj As GoObject)
        ' Removing an indicator child also drops it from the list. RemoveIndicator calls back into
        ' this method, but by then the entry is gone, so the inner RemoveIndicator finds index −1
        ' and returns.
        MyBase.Remove(obj)
        Dim ind As Indicator = TryCast(obj, Indicator)
        If ind IsNot Nothing Then
            RemoveIndicator(ind)
        End If
    End Sub

    Public Overridable Sub RemoveIndicator(ByVal ind As Indicator)
        If ind Is Nothing Then Return
        Dim i As Integer = myIndicators.IndexOf(ind)
        If i < 0 Then Return
        ' The entry goes before Remove is called, so the re-entry through the override above stops
        ' at once and records nothing.
        myIndicators.RemoveAt(i)
        Remove(ind)
        ' The old index and indicator go in the Old slots, which ChangeValue uses to reinsert the
        ' indicator on undo.
        Changed(RemovedIndicator, i, ind, GoObject.NullRect, 0, Nothing, GoObject.NullRect)
    End Sub

    Public Overridable Sub SetIndicator(ByVal index As Integer, ByVal ind As Indicator)
        If index < 0 OrElse index >= myIndicators.Count Then Return
        Dim old As Indicator = CType(myIndicators.Item(index), Indicator)
        If old Is ind Then Return
        ' Passing Nothing removes the entry, shifting every later indicator down by one.
        If ind Is Nothing Then
            myIndicators.RemoveAt(index)
        Else
            myIndicators.Item(index) = ind
        End If
        ' The list is already updated, so the Remove override finds no entry for old and records
        ' no separate removal.
        Remove(old)
        If ind IsNot Nothing Then Add(ind)
        Changed(ReplacedIndicator, index, old, GoObject.NullRect, index, ind, GoObject.NullRect)
    End Sub

    '*******************************************************************
    ' * Properties
    '*******************************************************************

    'redefine Indicator property as just zero index value
    Public Overrides Property Indicator() As Indicator
        Get
            Return GetIndicator(0)
        End Get
        Set(ByVal value As Indicator)
            ' With an empty list the setter appends, and a Nothing value is then ignored by
            ' InsertIndicator. With entries, index 0 is replaced, or removed when the value is
            ' Nothing.
            If IndicatorCount > 0 Then
                SetIndicator(0, value)
            Else
                AddIndicator(value)
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property IndicatorCount() As Integer
        Get
            Return myIndicators.Count
        End Get
    End Property

    Public Overridable ReadOnly Property Indicators() As ArrayList
        Get
            ' Returns the live list, so direct edits to it bypass Add and leave no change records.
            Return myIndicators
        End Get
    End Property

End Class 'MultipleIndicatorMeter

End Namespace

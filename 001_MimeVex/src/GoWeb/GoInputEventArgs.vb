Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace GoWeb
    ''' <summary>
    ''' The arguments to a <see cref="GoView" /> input event.
    ''' </summary>
    ''' <remarks>
    ''' This special kind of EventArgs holds information
    ''' that applies to a mouse or key event.
    ''' The location of the event is represented in two coordinate spaces,
    ''' both as the view (control) coordinate <see cref="ViewPoint" />
    ''' and the document coordinate <see cref="DocPoint" />.
    ''' <see cref="Buttons" /> get the buttons of the mouse event,
    ''' and <see cref="Modifiers" /> gets the alt, control, and shift keys
    ''' of both mouse and keyboard events.
    ''' <see cref="Key" /> returns the character typed or the key
    ''' for a virtual key.
    ''' <see cref="DoubleClick" /> gets whether this was a double click or
    ''' a single click.
    ''' <see cref="InputState" /> is ''Start'' by default.
    ''' <see cref="Delta" /> returns the distance scrolled by a mouse wheel event.
    ''' </remarks>
    <Serializable()> _
    Public Class GoInputEventArgs
        Inherits EventArgs
        ' constructors:

        ''' <summary>
        ''' Create a default object of InputEventArgs.
        ''' </summary>
        Public Sub New()
            ' Every other field keeps its zero default, so Modifiers 0 means no keys and Buttons
            ' None means no buttons.
            myInputState = GoInputState.Start
        End Sub
        ''' <summary>
        ''' Create a copy of a InputEventArgs.
        ''' </summary>
        Public Sub New(ByVal evt As GoInputEventArgs)
            myInputState = GoInputState.Start

            ' evt must not be Nothing; reading its properties would throw a
            ' NullReferenceException.
            ViewPoint = evt.ViewPoint
            DocPoint = evt.DocPoint
            Buttons = evt.Buttons
            Modifiers = evt.Modifiers
            Key = evt.Key
            DoubleClick = evt.DoubleClick
            Delta = evt.Delta
            ' The source's state is copied, so the copy starts as Start only when the source does.
            InputState = evt.InputState
        End Sub

        ' properties:
        ''' <summary>
        ''' Gets or sets the mouse buttons pressed during this mouse event.
        ''' </summary>
        Public Property Buttons() As MouseButtons
            Get
                Return myButtons
            End Get
            Set(ByVal value As System.Windows.Forms.MouseButtons)
                myButtons = value
            End Set
        End Property
        Private myButtons As MouseButtons
        ''' <summary>
        ''' Gets whether or not the Alt key is pressed.
        ''' </summary>
        Public Overridable ReadOnly Property Alt() As Boolean
            Get
                ' Alt is bit 4; for example, Modifiers 6 (Control and Alt) makes Alt and Control
                ' True and Shift False.
                Return ((Modifiers And 4) <> 0)
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets the mouse wheel movement for wheel events.
        ''' </summary>
        Public Property Delta() As Integer
            Get
                Return myDelta
            End Get
            Set(ByVal value As Integer)
                myDelta = value
            End Set
        End Property
        Private myDelta As Integer
        ''' <summary>
        ''' Gets or sets the mouse position in document coordinates, for a mouse event.
        ''' </summary>
        Public Property DocPoint() As PointF
            Get
                Return myDocPoint
            End Get
            Set(ByVal value As System.Drawing.PointF)
                myDocPoint = value
            End Set
        End Property
        Private myDocPoint As PointF
        ''' <summary>
        ''' Gets or sets whether this is the second click during a double click for a mouse event.
        ''' </summary>
        Public Property DoubleClick() As Boolean
            Get
                Return myDoubleClick
            End Get
            Set(ByVal value As Boolean)
                myDoubleClick = value
            End Set
        End Property
        Private myDoubleClick As Boolean
        ''' <summary>
        ''' Gets or sets whether this event is for a copy operation or a regular operation.
        ''' </summary>
        ''' <value>
        ''' Start by default.
        ''' </value>
        Public Property InputState() As GoInputState
            Get
                Return myInputState
            End Get
            Set(ByVal value As GoInputState)
                myInputState = value
            End Set
        End Property
        Private myInputState As GoInputState
        ''' <summary>
        ''' Gets whether or not the mouse button pressed is the right button.
        ''' </summary>
        Public Overridable ReadOnly Property IsContextButton() As Boolean
            Get
                ' This is an equality test, not a bit test, so Right together with Left gives
                ' False.
                Return (Buttons = Windows.Forms.MouseButtons.Right)
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets which key was pressed during a KeyDown event.
        ''' </summary>
        Public Property Key() As Integer
            Get
                Return myKey
            End Get
            Set(ByVal value As Integer)
                myKey = value
            End Set
        End Property
        Private myKey As Integer

        ''' <summary>
        ''' Gets or sets the shift, control, or alt key status during a key or mouse event.
        ''' </summary>
        ''' <remarks>
        ''' The value is a bitset: 1 for Shift, 2 for Control, 4 for Alt.
        ''' </remarks>
        Public Property Modifiers() As Integer
            Get
                Return myModifiers
            End Get
            Set(ByVal value As Integer)
                myModifiers = value
            End Set
        End Property
        Private myModifiers As Integer
        ''' <summary>
        ''' Gets whether or not the Shift key is pressed.
        ''' </summary>
        Public Overridable ReadOnly Property Shift() As Boolean
            Get
                ' Shift is bit 1, so any odd Modifiers value means Shift is pressed.
                Return ((Modifiers And 1) <> 0)
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets where in the view window the mouse happened.
        ''' </summary>
        ''' <remarks>
        ''' This location (a <see cref="Point" />) is the view coordinate of the event.
        ''' </remarks>
        Public Property ViewPoint() As Point
            Get
                Return myViewPoint
            End Get
            Set(ByVal value As System.Drawing.Point)
                myViewPoint = value
            End Set
        End Property
        Private myViewPoint As Point

        ''' <summary>
        ''' Gets whether or not the Control key is pressed.
        ''' </summary>
        Public Overridable ReadOnly Property Control() As Boolean
            Get
                ' Control is bit 2; for example, Modifiers 3 means Shift and Control.
                Return ((Modifiers And 2) <> 0)
            End Get
        End Property

    End Class
End Namespace

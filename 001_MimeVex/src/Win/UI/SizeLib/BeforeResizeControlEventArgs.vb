' Event data describing a pending resize of one Windows Forms control: the control plus its
' proposed left, top, width, height, font size and image size. Every value is a plain settable
' property, so a handler can change the proposed values or set Ignore.
Namespace Win.UI.SizeLib
Public Class BeforeResizeControlEventArgs
    Inherits System.EventArgs
    Private PCurrentControl As System.Windows.Forms.Control
    Private PIgnore As Boolean
    ''' <summary>
    ''' Geometry and font size are Doubles, so fractional values are carried here without rounding.
    ''' </summary>
    Private PNewFontSize As Double
    Private PNewHeight As Double
    Private PNewLeft As Double
    Private PNewTop As Double
    Private PNewWidth As Double

    Public Property CurrentControl() As System.Windows.Forms.Control
        Get
            Return PCurrentControl
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            PCurrentControl = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays False until a handler sets it.
    ''' </summary>
    Public Property Ignore() As Boolean
        Get
            Return PIgnore
        End Get
        Set(ByVal Value As Boolean)
            PIgnore = Value
        End Set
    End Property

    Public Property NewFontSize() As Double
        Get
            Return PNewFontSize
        End Get
        Set(ByVal Value As Double)
            PNewFontSize = Value
        End Set
    End Property

    Public Property NewHeight() As Double
        Get
            Return PNewHeight
        End Get
        Set(ByVal Value As Double)
            PNewHeight = Value
        End Set
    End Property

    Public Property NewImageSize() As System.Drawing.Size
        Get
            Return PNewImageSize
        End Get
        Set(ByVal Value As System.Drawing.Size)
            PNewImageSize = Value
        End Set
    End Property

    Public Property NewLeft() As Double
        Get
            Return PNewLeft
        End Get
        Set(ByVal Value As Double)
            PNewLeft = Value
        End Set
    End Property

    Public Property NewTop() As Double
        Get
            Return PNewTop
        End Get
        Set(ByVal Value As Double)
            PNewTop = Value
        End Set
    End Property

    Public Property NewWidth() As Double
        Get
            Return PNewWidth
        End Get
        Set(ByVal Value As Double)
            PNewWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Size.Empty (0 by 0), unlike the other fields, which take the language defaults of
    ''' 0, False and Nothing.
    ''' </summary>
    Private PNewImageSize As System.Drawing.Size = System.Drawing.Size.Empty
    Public Sub New()
    End Sub

End Class
End Namespace

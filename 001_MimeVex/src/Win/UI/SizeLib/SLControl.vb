' Holds the resize settings for one control: the linked Control, minimum and maximum control, font
' and image sizes, flags that turn resizing on or off overall, per direction and for font and
' image, and a collection of extra property items. The Reset and ShouldSerialize method pairs
' follow the designer naming convention, so sizes left at zero and an empty collection are left
' out of generated code. Friend fields marked NonSerialized hold working state that binary
' serialization skips: first and last geometry and font size, the image, and property descriptors.
' Dispose releases the image and each property item.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Namespace Win.UI.SizeLib
<System.ComponentModel.TypeConverterAttribute(GetType(SLControlTypeConverter)), Serializable()> _
Public Class SLControl
    Implements IDisposable
    Public Sub New()
        ' Field initialisers run before this body, so PProperties already exists here; this gives
        ' the collection a reference back to this instance.
        PProperties.Parent = Me
    End Sub
    ' Method for properties
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposes the image only when one is set, then disposes each item in the property
        ' collection while holding a lock on it.
        If Not Image Is Nothing Then
            Image.Dispose()
        End If
        SyncLock PProperties
            For Each Prop As SLPropertyItem In PProperties
                Prop.Dispose()
            Next
        End SyncLock
    End Sub ' Dispose
    ''' <summary>
    ''' The designer calls Reset methods by name when a user resets a property; each one puts a new
    ''' default object in place rather than changing the old one.
    ''' </summary>
    Public Sub ResetControlSize()
        ControlSize = New SLSizeSize
    End Sub
    Public Sub ResetFontSize()
        FontSize = New SLFontSize
    End Sub
    Public Sub ResetImageSize()
        ImageSize = New SLSizeSize
    End Sub
    Public Sub ResetProperties()
        ' Empties the existing collection rather than replacing it, since Properties has no
        ' setter.
        Properties.Clear()
    End Sub ' ResetProperties
    Public Function ShouldSerializeControlSize() As Boolean
        ' The size is kept in generated code when any of the four bounds is nonzero; for example a
        ' Minimum of 100 by 0 with a zero Maximum still returns True.
        If PControlSize.Maximum.Height = 0 AndAlso _
            PControlSize.Maximum.Width = 0 AndAlso _
            PControlSize.Minimum.Height = 0 AndAlso _
            PControlSize.Minimum.Width = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function ShouldSerializeFontSize() As Boolean
        ' Only both bounds at 0.0 leave the font size out of generated code.
        If PFontSize.Maximum = 0.0 AndAlso _
           PFontSize.Minimum = 0.0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Public Function ShouldSerializeImageSize() As Boolean

        If PImageSize.Maximum.Height = 0 AndAlso _
            PImageSize.Maximum.Width = 0 AndAlso _
            PImageSize.Minimum.Height = 0 AndAlso _
            PImageSize.Minimum.Width = 0 Then
            Return False
        Else
            Return True
        End If
    End Function ' ShouldSerializeImageSize
    Public Function ShouldSerializeProperties() As Boolean
        ' An empty collection is left out, the same state ResetProperties produces.
        If PProperties.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function ' ShouldSerializeProperties

    ' DO NOT MODIFY BELOW THIS LINE

#Region "Hidden Properties"
    ' Hidden because StyleLibrary does not supported associating a SLControl class with a System.Web.UI.Control
    <System.NonSerialized()> _
    Friend HasFontDataProperty As Boolean
    <System.NonSerialized()> _
    Friend FontDataPropertyChecked As Boolean
    ' A placeholder for holding a inherited class's property.
    ' This property will not be serialized.
    <System.NonSerialized()> _
    Friend FontDataProperty As Object = False
    <System.NonSerialized()> _
    Friend ImageProperty As PropertyDescriptor
    ''' <summary>
    ''' Starts True, unlike HasFontDataProperty, which starts False.
    ''' </summary>
    <System.NonSerialized()> _
     Friend HasImageProperty As Boolean = True
    ' Represent the Image of the control being programmed.
    <System.NonSerialized()> _
    Friend Image As Image
    <System.NonSerialized()> _
    Friend SizeInPointsProperty As PropertyDescriptor
#End Region


#Region "Design Time Properties"

    ' Represent the size of the form when resize function is called.
    ' previously first called
    <System.NonSerialized()> _
    Friend FirstTop As Int32 = Int32.MinValue
    ' Variables to store the Top, Left, Width, and Height for current resize call.
    <System.NonSerialized()> _
    Friend LastTop As Int32 = Int32.MinValue

    ''' <summary>
    ''' Like every First and Last field here, starts at its type's MinValue rather than zero.
    ''' </summary>
    <System.NonSerialized()> _
    Friend FirstWidth As Int32 = Int32.MinValue
    <System.NonSerialized()> _
     Friend LastWidth As Int32 = Int32.MinValue

    <System.NonSerialized()> _
    Friend FirstHeight As Int32 = Int32.MinValue
    <System.NonSerialized()> _
    Friend LastHeight As Int32 = Int32.MinValue

    <System.NonSerialized()> _
    Friend FirstLeft As Int32 = Int32.MinValue
    <System.NonSerialized()> _
    Friend LastLeft As Int32 = Int32.MinValue

    ' Save the first font size to calculate the necessary increase.
    <System.NonSerialized()> _
    Friend FirstFontSize As Single = Single.MinValue
    <System.NonSerialized()> _
    Friend LastFontSize As Single = Single.MinValue

#End Region

    ' Variable room for anything that needs to be stored per control basis.

#Region "Members"
    Protected PControl As Control
    Protected PControlSize As New SLSizeSize ' Represent the minimum size of the control.
    ''' <summary>
    ''' Both bounds start at 0.0, the state ShouldSerializeFontSize treats as the default.
    ''' </summary>
    Protected PFontSize As New SLFontSize(0.0F, 0.0F) ' Represent the Font size of the control.
    Protected PImageSize As New SLSizeSize ' Represent the Image size of the form.
    ''' <summary>
    ''' Created once and exposed read-only through Properties.
    ''' </summary>
    Protected PProperties As New SLPropertyItemCollection
    ''' <summary>
    ''' All five flags start True, matching their DefaultValue(True) attributes, so the designer
    ''' writes one only after it is set to False.
    ''' </summary>
    Protected PResize As Boolean = True
    Protected PResizeFont As Boolean = True
    Protected PResizeHorizontally As Boolean = True
    Protected PResizeImage As Boolean = True
    Protected PResizeVertically As Boolean = True
#End Region

#Region "Property Wrapper"
    ''' <summary>
    ''' Browsable(False) hides this property from the property grid, while the Visible serialization
    ''' setting still writes it to generated code; the Nothing default means it is written only when
    ''' set.
    ''' </summary>
    <Description("Indicates the control which this SLControl class is associated to."), _
     DefaultValue(CType(Nothing, String)), Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
     Category("Control")> Property [Control]() As Control
        Set(ByVal Value As Control)
            PControl = Value
        End Set
        Get
            [Control] = PControl
        End Get
    End Property
    <Description("Indicates maximum and minimum size of Control."), _
     Category("Control")> _
    Property ControlSize() As SLSizeSize
        Set(ByVal Value As SLSizeSize)
            PControlSize = Value
        End Set
        Get
            ControlSize = PControlSize
        End Get
    End Property
    <Description("Indicates maximum and minimum size of font."), _
     Category("Font")> _
    Property FontSize() As SLFontSize
        Set(ByVal Value As SLFontSize)
            PFontSize = Value
        End Set
        Get
            FontSize = PFontSize
        End Get
    End Property
    <Description("Indicates maximum and minimum size of Image."), _
     Category("Image")> _
    Property ImageSize() As SLSizeSize
        Set(ByVal Value As SLSizeSize)
            PImageSize = Value
        End Set
        Get
            ImageSize = PImageSize
        End Get
    End Property
    ''' <summary>
    ''' Content visibility makes the designer write the collection's items one by one instead of
    ''' assigning a new collection, which suits a property without a setter.
    ''' </summary>
    <Description("A collection of custom properties to be resized."), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
     Category("Custom")>
    ReadOnly Property Properties() As SLPropertyItemCollection
        Get
            Properties = PProperties
        End Get
    End Property
    <Description("Indicates whether the control should be resized."), _
    DefaultValue(True), _
    Category("Control")>
    Public Property Resize() As Boolean
        Set(ByVal Value As Boolean)
            PResize = Value
        End Set
        Get
            Return PResize
        End Get
    End Property
    <Description("Indicates whether the control's font will be resized or not"), _
     DefaultValue(True), _
     Category("Font")> _
    Property ResizeFont() As Boolean
        Set(ByVal Value As Boolean)
            PResizeFont = Value
        End Set
        Get
            ResizeFont = PResizeFont
        End Get
    End Property
    <Description("Indicates whether the control will be resized horizontally or not."), _
     DefaultValue(True), _
     Category("Control")> _
    Property ResizeHorizontally() As Boolean
        Set(ByVal Value As Boolean)
            PResizeHorizontally = Value
        End Set
        Get
            Return PResizeHorizontally
        End Get
    End Property
    <Description("Indicates whether the control's image will be resized or not"), _
     DefaultValue(True), _
     Category("Image")> _
    Property ResizeImage() As Boolean
        Set(ByVal Value As Boolean)
            PResizeImage = Value
        End Set
        Get
            ResizeImage = PResizeImage
        End Get
    End Property
    <Description("Indicates whether the control will be resized vertically or not."), _
     DefaultValue(True), _
     Category("Control")> _
    Property ResizeVertically() As Boolean
        Set(ByVal Value As Boolean)
            PResizeVertically = Value
        End Set
        Get
            Return PResizeVertically
        End Get
    End Property
#End Region
End Class ' SLControl
End Namespace

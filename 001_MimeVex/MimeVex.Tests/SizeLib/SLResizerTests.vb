Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports MimeVex.Win.UI.SizeLib

''' <summary>
''' Shares the SizeLib collection with the other SizeLib test classes, so xUnit runs them one after
''' another.
''' </summary>
<Collection("SizeLib")>
Public Class SLResizerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets a fresh 400 by 300 form. It holds a
    ''' button at (100,100,80,20) in a 10-point font, a panel at (0,200,200,100) with a label at
    ''' (10,10,50,20), and a picture box at (300,0,40,20) with a 40 by 20 image.
    ''' </summary>
    Private ReadOnly Host As New Form()
    Private ReadOnly OkButton As New Button()
    Private ReadOnly Box As New Panel()
    Private ReadOnly Caption As New Label()
    Private ReadOnly Picture As New PictureBox()
    Private ReadOnly Resizer As New SLResizer()

    Public Sub New()
        Host.ClientSize = New Size(400, 300)
        OkButton.Name = "OkButton"
        OkButton.SetBounds(100, 100, 80, 20)
        OkButton.Font = New Font("DejaVu Sans", 10.0F)
        Box.SetBounds(0, 200, 200, 100)
        Caption.SetBounds(10, 10, 50, 20)
        Box.Controls.Add(Caption)
        Picture.SetBounds(300, 0, 40, 20)
        Picture.Image = New Bitmap(40, 20)
        Host.Controls.Add(OkButton)
        Host.Controls.Add(Box)
        Host.Controls.Add(Picture)
        Host.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Resizer.Dispose()
        Host.Dispose()
    End Sub

    ''' <summary>
    ''' Wires the resizer the way designer code does, between BeginInit and EndInit. The start size
    ''' is the current 400 by 300, the base that every later scale is measured from.
    ''' </summary>
    Private Sub Attach()
        CType(Resizer, ISupportInitialize).BeginInit()
        Resizer.MainContainerStartSize = Host.ClientSize
        Resizer.MainContainer = Host
        CType(Resizer, ISupportInitialize).EndInit()
    End Sub

    Private Sub ResizeTo(ByVal width As Integer, ByVal height As Integer)
        Host.ClientSize = New Size(width, height)
        ' Lets the resize messages be handled before the test reads any bounds.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub ResizingTheFormScalesItsControlsFontsAndImages()
        Dim scales As AfterResizeEventArgs = Nothing
        AddHandler Resizer.AfterResize, Sub(s, e) scales = e
        Attach()
        ' Scales are 800/400 = 2 across and 450/300 = 1.5 down. The button goes from
        ' (100,100,80,20) to (200,150,160,30) and its font from 10 to 15, the reported FontScale
        ' of 1.5. The label in the panel goes from (10,10,50,20) to (20,15,100,30), and the image
        ' from 40x20 to 80x30.
        ResizeTo(800, 450)
        Assert.Equal(New Rectangle(200, 150, 160, 30), OkButton.Bounds)
        Assert.Equal(15.0F, OkButton.Font.Size)
        Assert.Equal(New Rectangle(20, 15, 100, 30), Caption.Bounds)
        Assert.Equal(New Size(80, 30), Picture.Image.Size)
        Assert.Equal(2.0, scales.XScale)
        Assert.Equal(1.5, scales.FontScale)
    End Sub

    <Fact>
    Public Sub LimitsAndAxisOptionsAreApplied()
        Attach()
        Resizer.GetResizer(OkButton).FontSize = New SLFontSize(8, 14)
        Resizer.GetResizer(OkButton).ControlSize = New SLSizeSize(Size.Empty, New Size(150, 0))
        Resizer.GetResizer(Caption).ResizeVertically = False
        Resizer.GetResizer(Picture).ImageSize = New SLSizeSize(Size.Empty, New Size(60, 0))
        ' With the same scales of 2 and 1.5, the font of 15 is clamped to the maximum of 14. The
        ' button width of 160 is capped at 150, while a maximum height of 0 leaves 30 alone. The
        ' label keeps top 10 and height 20 but still scales across, and the image width of 80 is
        ' capped at 60.
        ResizeTo(800, 450)
        Assert.Equal(14.0F, OkButton.Font.Size)
        Assert.Equal(New Rectangle(200, 150, 150, 30), OkButton.Bounds)
        Assert.Equal(New Rectangle(20, 10, 100, 20), Caption.Bounds)
        Assert.Equal(New Size(60, 30), Picture.Image.Size)
    End Sub

    ''' <summary>
    ''' Ignore leaves the button as it was, font included. NewWidth replaces the label's computed
    ''' width of 100 with 70, while its other bounds still scale.
    ''' </summary>
    Private Sub SkipButtonNarrowCaption(ByVal sender As Object, ByRef e As BeforeResizeControlEventArgs)
        If e.CurrentControl Is OkButton Then e.Ignore = True
        If e.CurrentControl Is Caption Then e.NewWidth = 70
    End Sub

    <Fact>
    Public Sub BeforeResizeControlCanSkipOrChangeAControl()
        AddHandler Resizer.BeforeResizeControl, AddressOf SkipButtonNarrowCaption
        Attach()
        ResizeTo(800, 450)
        Assert.Equal(New Rectangle(100, 100, 80, 20), OkButton.Bounds)
        Assert.Equal(10.0F, OkButton.Font.Size)
        Assert.Equal(New Rectangle(20, 15, 70, 30), Caption.Bounds)
    End Sub

    <Fact>
    Public Sub OutsideChangesBecomeBaselinesAndDisablingPauses()
        ' After the first resize the button is moved to 300, and shrinking back to 400 by 300
        ' halves that to 150, so the moved value became the baseline. While disabled nothing
        ' changes. After re-enabling, factors are measured from 400 by 300, so 800 by 600 doubles
        ' everything: left 200 to 400, top 100 to 200, size 80x20 to 160x40, font 10 to 20.
        Attach()
        ResizeTo(800, 450)
        OkButton.Left = 300
        ResizeTo(400, 300)
        Assert.Equal(150, OkButton.Left)
        Resizer.Enabled = False
        ResizeTo(800, 450)
        Assert.Equal(New Rectangle(150, 100, 80, 20), OkButton.Bounds)
        OkButton.Left = 200
        Resizer.Enabled = True
        ResizeTo(800, 600)
        Assert.Equal(New Rectangle(400, 200, 160, 40), OkButton.Bounds)
        Assert.Equal(20.0F, OkButton.Font.Size)
    End Sub

    <Fact>
    Public Sub EntriesMadeBeforeMainContainerKeepTheirOptions()
        ' The designer's InitializeComponent adds SLControl entries first, then sets MainContainer.
        Dim entry As New SLControl()
        entry.Control = OkButton
        entry.ResizeFont = False
        CType(Resizer, ISupportInitialize).BeginInit()
        Resizer.Controls.Add(entry)
        Resizer.MainContainerStartSize = Host.ClientSize
        Resizer.MainContainer = Host
        CType(Resizer, ISupportInitialize).EndInit()
        ' The entry added before MainContainer is kept rather than replaced. The bounds still
        ' scale by 2 and 1.5, but ResizeFont False keeps the font at 10.
        ResizeTo(800, 450)
        Assert.Same(entry, Resizer.GetResizer(OkButton))
        Assert.Equal(New Rectangle(200, 150, 160, 30), OkButton.Bounds)
        Assert.Equal(10.0F, OkButton.Font.Size)
    End Sub

    <Fact>
    Public Sub FontPropertyItemWithOnlyAMinimumScalesFreelyAbove()
        Box.Font = New Font("DejaVu Sans", 10.0F)
        Attach()
        Resizer.GetResizer(Box).ResizeFont = False
        ' With the panel's own font scaling off, this item scales Font by the font scale: 10 × 1.5
        ' = 15. The maximum of 0 sets no upper limit above the minimum of 8.
        Dim item As New SLPropertyItem(ScaleType.FontScale, "Font", PropertyType.Font)
        item.FontSize = New SLFontSize(8, 0)
        Resizer.GetResizer(Box).Properties.Add(item)
        ResizeTo(800, 450)
        Assert.Equal(15.0F, Box.Font.Size)
    End Sub

    <Fact>
    Public Sub PropertyItemsScaleTheValueTheirPathNames()
        Dim list As New ListView()
        list.SetBounds(0, 0, 200, 100)
        list.Columns.Add("Name", 100)
        Host.Controls.Add(list)
        Attach()
        ' The column width of 100 would double to 200 on the resize, and the maximum caps it at
        ' 190.
        Dim item As New SLPropertyItem(ScaleType.XScale, "Columns.ColumnHeader[0].Width", PropertyType.Numeric)
        item.NumericSize = New SLNumericSize(0, 190)
        Resizer.GetResizer(list).Properties.Add(item)
        ' A path ending at a text value is refused for a Numeric item, and the failed Add leaves
        ' the count at 1.
        Assert.Throws(Of ArgumentException)(
            Sub() Resizer.GetResizer(list).Properties.Add(New SLPropertyItem(ScaleType.XScale, "Columns.ColumnHeader[0].Text", PropertyType.Numeric)))
        ResizeTo(800, 450)
        Assert.Equal(190, list.Columns(0).Width)
        Assert.Equal(1, Resizer.GetResizer(list).Properties.Count)
        ResizeTo(600, 300)
        ' From the baseline width of 100, 600/400 = 1.5 gives 150; the capped 190 is not used as
        ' the base.
        Assert.Equal(150, list.Columns(0).Width)
    End Sub
End Class

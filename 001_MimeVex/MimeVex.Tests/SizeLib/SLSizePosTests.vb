Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports MimeVex.Win.UI.SizeLib

<Collection("SizeLib")>
Public Class SLSizePosTests
    Implements IDisposable

    ' Under Mono, ApplicationData is $XDG_CONFIG_HOME.
    Private ReadOnly ConfigHome As String = Path.Combine(Path.GetTempPath(), "sizepos-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Kept so Dispose can restore the value the process had.
    ''' </summary>
    Private ReadOnly OldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    ''' <summary>
    ''' Where the tests expect SLSizePos to write this form's settings, under the temporary config
    ''' home. The file name carries the form's Name, which is set below.
    ''' </summary>
    Private ReadOnly SavedFile As String = Path.Combine(ConfigHome, "Draterio!SizePos", "MimeVex.SizePosForm.spr")

    Private Class SizePosForm
        Inherits Form
        Friend ReadOnly SizePos As New SLSizePos()

        Public Sub New(ByVal bounds As Rectangle)
            Name = "SizePosForm"
            ' Manual placement, so the bounds given here stand until SLSizePos changes them.
            StartPosition = FormStartPosition.Manual
            Me.Bounds = bounds
            ' Attached in the constructor, before the form is shown.
            SizePos.MainContainer = Me
        End Sub
    End Class

    Public Sub New()
        ' Points the config home at a folder unique to this test before any form is created.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ConfigHome)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", OldConfigHome)
        ' Restores the variable and removes whatever the test wrote.
        If Directory.Exists(ConfigHome) Then Directory.Delete(ConfigHome, True)
    End Sub

    Private Shared Function Opened(ByVal form As SizePosForm) As SizePosForm
        form.Show()
        ' Lets the load-time handling run before the caller reads the bounds.
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub BoundsSavedOnCloseAreRestoredOnTheNextLoad()
        Dim first As SizePosForm = Opened(New SizePosForm(New Rectangle(10, 10, 300, 200)))
        first.SetBounds(50, 60, 500, 400)
        Application.DoEvents()
        first.Close()
        Assert.True(File.Exists(SavedFile))
        Dim second As SizePosForm = Opened(New SizePosForm(New Rectangle(10, 10, 300, 200)))
        ' The second form starts at (10,10,300,200) but takes the bounds saved when the first form
        ' closed.
        Assert.Equal(New Rectangle(50, 60, 500, 400), second.Bounds)
        second.Close()
    End Sub

    <Fact>
    Public Sub UnsavedValuesAreMarkedAndKeepTheFormsOwn()
        Dim first As New SizePosForm(New Rectangle(10, 10, 300, 200))
        first.SizePos.SaveFormPosition = False
        Opened(first).SetBounds(50, 60, 500, 400)
        Application.DoEvents()
        first.Close()
        Dim saved As New XmlDocument()
        saved.Load(SavedFile)
        ' With SaveFormPosition off, Top is written as Integer.MinValue. The next form keeps its
        ' own position (30,40) but takes the saved 500 by 400 size.
        Assert.Equal(Integer.MinValue.ToString(), saved.DocumentElement.GetAttribute("Top"))
        Dim second As SizePosForm = Opened(New SizePosForm(New Rectangle(30, 40, 300, 200)))
        Assert.Equal(New Rectangle(30, 40, 500, 400), second.Bounds)
        second.Close()
    End Sub

    <Fact>
    Public Sub BoundsAreRescaledToANewScreenSize()
        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        Directory.CreateDirectory(Path.GetDirectoryName(SavedFile))
        ' A saved screen twice the current working area makes the load halve the bounds:
        ' (100,120,600,400) becomes (50,60,300,200), replacing the form's own 300 by 100.
        File.WriteAllText(SavedFile, String.Format(
            "<SizePosForm Top=""120"" Left=""100"" Height=""400"" Width=""600"" WindowState=""0"" ScreenHeight=""{0}"" ScreenWidth=""{1}"" />",
            area.Height * 2, area.Width * 2))
        Dim form As SizePosForm = Opened(New SizePosForm(New Rectangle(10, 10, 300, 100)))
        Assert.Equal(New Rectangle(50, 60, 300, 200), form.Bounds)

        ' Mono never raises SystemEvents.DisplaySettingsChanged, so its handler is called directly.
        Dim seen As ResolutionChangedEventArgs = Nothing
        AddHandler form.SizePos.ResolutionChanged, Sub(s, e) seen = e
        ' The private fields and the handler are reached by name, so renaming them breaks this
        ' test. The stored screen is set to half the area, and then the handler reports the change
        ' and scales by 2, back to (100,120,600,400).
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        GetType(SLSizePos).GetField("ScreenWidth", flags).SetValue(form.SizePos, area.Width \ 2)
        GetType(SLSizePos).GetField("ScreenHeight", flags).SetValue(form.SizePos, area.Height \ 2)
        GetType(SLSizePos).GetMethod("DispSetChanged", flags).Invoke(form.SizePos, New Object() {Nothing, EventArgs.Empty})
        Assert.Equal(area.Width \ 2, seen.OldWidth)
        Assert.Equal(area.Width, seen.NewWidth)
        Assert.Equal(New Rectangle(100, 120, 600, 400), form.Bounds)
        form.Close()
    End Sub
End Class

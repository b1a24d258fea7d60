' Remembers a Windows form's position, size and window state between runs and rescales them when
' the screen's working area differs. Assigning MainContainer hooks the form's Load, Move, Resize
' and Closed events plus the system display-settings event. Load restores and rescales geometry
' from an XML file, Move and Resize track the normal-state bounds in the Form* fields,
' DispSetChanged rescales them when the display changes, and Closed writes them back. The IsBusy
' flag marks programmatic changes so the tracking handlers do not record them, and Dispose unhooks
' the same handlers.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.IO
Imports System.Management
Imports System.Xml
Imports System.Windows.Forms
Imports System.Drawing

Namespace Win.UI.SizeLib

#Region "Class"
    ''' <summary>
    ''' A component placed on a form in the designer; the three Save and Catch options choose which
    ''' of position, size and screen size are persisted, and Integer.MinValue is written for any
    ''' part left out.
    ''' </summary>
    <System.Drawing.ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.SLSizePos.ico"), System.ComponentModel.Designer(GetType(SLSizePosComponentDesigner))> Public Class SLSizePos
        Inherits System.ComponentModel.Component

#Region "Member variabeles"

        ''' <summary>
        ''' The tracked form, set once through MainContainer and used by every handler.
        ''' </summary>
        Private PMainContainer As Form
        ''' <summary>
        ''' Last known normal-state bounds of the form in pixels; these fields, not the live form,
        ''' are what gets saved and rescaled.
        ''' </summary>
        Private FormHeight As Integer
        Private FormLeft As Integer
        ''' <summary>
        ''' Window state code: 0 Normal, 1 Minimized, 2 Maximized, matching the WindowState
        ''' attribute in the file.
        ''' </summary>
        Private FormState As Integer
        Private FormTop As Integer
        Private FormWidth As Integer
        ''' <summary>
        ''' True while this component itself moves or resizes the form, so FormMove and FormResize
        ''' ignore the events that this causes.
        ''' </summary>
        Private IsBusy As Boolean
        Private PCatchResolutionChanges As Boolean = True
        Private PMainContainerStartSize As Size = Size.Empty
        Private PSaveFormPosition As Boolean = True
        Private PSaveFormSize As Boolean = True
        ''' <summary>
        ''' Reference screen size for the fallback path in FormLoad; empty until set through
        ''' ScreenStartSize.
        ''' </summary>
        Private PScreenStartSize As Size = System.Drawing.Size.Empty
        ''' <summary>
        ''' Working-area size that the Form* values were measured against; scaling divides by these.
        ''' </summary>
        Private ScreenHeight As Integer
        Private ScreenWidth As Integer

#End Region

#Region "Components"

        Private components As Container

#End Region

#Region "Exposed Events"

        Public Delegate Sub ResolutionChangedEventHandler(ByVal sender As Object, ByVal e As ResolutionChangedEventArgs)

        ''' <summary>
        ''' Raised from DispSetChanged after the stored bounds are rescaled, carrying the previous
        ''' and the new working-area sizes.
        ''' </summary>
        <Category("Resolution"), Browsable(True), Description("Occurs when the screen resolution is changed.")> _
        Public Event ResolutionChanged As ResolutionChangedEventHandler

#End Region

#Region "Constructors"

        Public Sub New()

            InitializeComponent()

        End Sub

        Public Sub New(ByVal container As IContainer)

            container.Add(Me)

            InitializeComponent()

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The handlers are removed with fresh delegates, which VB matches by target and method.
        ''' Unhooking the static SystemEvents handler matters because that event would otherwise
        ''' keep this component reachable.
        ''' </summary>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

            If disposing Then

                If PMainContainer IsNot Nothing Then

                    RemoveHandler PMainContainer.Load, New EventHandler(AddressOf FormLoad)
                    RemoveHandler PMainContainer.Move, New EventHandler(AddressOf FormMove)
                    RemoveHandler PMainContainer.Resize, New EventHandler(AddressOf FormResize)
                    RemoveHandler PMainContainer.Closed, New EventHandler(AddressOf FormClosed)

                End If

                RemoveHandler SystemEvents.DisplaySettingsChanged, New EventHandler(AddressOf DispSetChanged)

                If components IsNot Nothing Then

                    components.Dispose()

                End If

            End If

            MyBase.Dispose(disposing)

        End Sub
        ''' <summary>
        ''' Rescales the stored bounds by the ratio of the form's current screen working area to the
        ''' one last recorded. Example: ScreenHeight 768 becoming 1024 gives a vertical factor of
        ''' 1.333, so a height of 600 becomes 800 and a top of 90 becomes 120. Only a normal-state
        ''' form is moved; a minimized or maximized form keeps the rescaled values in the fields
        ''' until FormResize reapplies them on restore.
        ''' </summary>
        Private Sub DispSetChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            ' Stops FormMove and FormResize from overwriting the Form* fields while the new bounds
            ' are applied.
            IsBusy = True

            If PCatchResolutionChanges Then

                Dim NewScreen As Rectangle = Screen.FromControl(PMainContainer).WorkingArea
                Dim VerticalFactor As Double = Convert.ToDouble(NewScreen.Height) / Convert.ToDouble(ScreenHeight)
                Dim HorizontalFactor As Double = Convert.ToDouble(NewScreen.Width) / Convert.ToDouble(ScreenWidth)


                FormHeight = Convert.ToInt32(VerticalFactor * FormHeight)
                FormWidth = Convert.ToInt32(HorizontalFactor * FormWidth)
                FormTop = Convert.ToInt32(VerticalFactor * FormTop)
                FormLeft = Convert.ToInt32(HorizontalFactor * FormLeft)

                If FormState = 0 Then

                    PMainContainer.Height = FormHeight
                    PMainContainer.Width = FormWidth
                    PMainContainer.Top = FormTop
                    PMainContainer.Left = FormLeft

                End If

                ' ResolutionChangedEvent is the hidden field behind the event, so the args are
                ' built only when a handler is attached.
                If ResolutionChangedEvent IsNot Nothing Then

                    Dim rce As New ResolutionChangedEventArgs

                    rce.NewHeight = NewScreen.Height
                    rce.NewWidth = NewScreen.Width
                    rce.OldHeight = ScreenHeight
                    rce.OldWidth = ScreenWidth

                    RaiseEvent ResolutionChanged(Me, rce)

                End If

                ' Updated after the event is raised, so the next change scales from this working
                ' area.
                ScreenHeight = NewScreen.Height
                ScreenWidth = NewScreen.Width

            End If

            IsBusy = False

        End Sub

        ''' <summary>
        ''' Writes one element, named after the form, to a file called app.form.spr in a fixed
        ''' folder under the user's roaming application data. Each option left off stores
        ''' Integer.MinValue, which FormLoad reads as "keep the form's own value". The file is
        ''' rewritten on every close and relies on the folder that FormLoad created.
        ''' </summary>
        Private Sub FormClosed(ByVal sender As System.Object, ByVal e As System.EventArgs)

            ' Form.ToString gives the type's full name followed by ", Text: ...", so this keeps
            ' the text before the first dot after position 0; for example "MyApp.MainForm, Text:
            ' Main" gives "MyApp". A type name with no such dot makes Substring throw.
            Dim AppName As String = sender.ToString().Substring(0, sender.ToString().IndexOf(".", 1))
            Dim xWriter As XmlTextWriter

            xWriter = New XmlTextWriter(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Draterio!SizePos", AppName & "." & PMainContainer.Name.ToString() & ".spr"), Nothing)

            xWriter.WriteStartElement(PMainContainer.Name.ToString())

            If PSaveFormPosition Then

                xWriter.WriteAttributeString("Top", FormTop.ToString())
                xWriter.WriteAttributeString("Left", FormLeft.ToString())

            Else

                xWriter.WriteAttributeString("Top", Convert.ToString(Integer.MinValue))
                xWriter.WriteAttributeString("Left", Convert.ToString(Integer.MinValue))

            End If

            If Not PSaveFormSize Then

                xWriter.WriteAttributeString("Height", Convert.ToString(Integer.MinValue))
                xWriter.WriteAttributeString("Width", Convert.ToString(Integer.MinValue))
                xWriter.WriteAttributeString("WindowState", Convert.ToString(Integer.MinValue))

            Else

                xWriter.WriteAttributeString("Height", FormHeight.ToString())
                xWriter.WriteAttributeString("Width", FormWidth.ToString())

                ' Records the state at close so that a form closed minimized or maximized reopens
                ' that way; the saved Height and Width remain the normal-state bounds.
                Select Case PMainContainer.WindowState
                    Case FormWindowState.Normal
                        FormState = 0
                    Case FormWindowState.Minimized
                        FormState = 1
                    Case FormWindowState.Maximized
                        FormState = 2
                End Select

                xWriter.WriteAttributeString("WindowState", FormState.ToString())

            End If

            If PCatchResolutionChanges Then

                xWriter.WriteAttributeString("ScreenHeight", ScreenHeight.ToString())
                xWriter.WriteAttributeString("ScreenWidth", ScreenWidth.ToString())

            Else

                xWriter.WriteAttributeString("ScreenHeight", Convert.ToString(Integer.MinValue))
                xWriter.WriteAttributeString("ScreenWidth", Convert.ToString(Integer.MinValue))

            End If

            xWriter.WriteEndElement()
            xWriter.Flush()
            xWriter.Close()

        End Sub

        ''' <summary>
        ''' Restores position, then size and state, then applies rescaling, each step only when its
        ''' option is on. The file's element name must equal the form's Name; other nodes are
        ''' skipped.
        ''' </summary>
        Private Sub FormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim AppName As String = sender.ToString().Substring(0, sender.ToString().IndexOf(".", 1))

            ' Created here, on load, so that FormClosed can write its file later.
            If Not Directory.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Draterio!SizePos")) Then

                Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Draterio!SizePos"))

            End If

            Dim xReader As XmlTextReader
            Dim NewScreen As Rectangle
            Dim VerticalFactor As Double
            Dim HorizontalFactor As Double
            Dim DefaultScreen As Rectangle
            Dim DefaultVerticalFactor As Double
            Dim DefaultHorizontalFactor As Double

            xReader = New XmlTextReader(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Draterio!SizePos", AppName & "." & PMainContainer.Name.ToString() & ".spr"))
            ' With no resolver, the reader fetches nothing outside this file.
            xReader.XmlResolver = Nothing

            IsBusy = True

            Try

                While xReader.Read()

                    ' This double negation matches only nodes whose name equals the form's Name.
                    If Not xReader.Name <> PMainContainer.Name Then

                        If PSaveFormPosition Then

                            xReader.MoveToAttribute("Top")
                            ' Integer.MinValue means the option was off when saving, so the form's
                            ' current value is kept.
                            If XmlConvert.ToInt32(xReader.Value) = Integer.MinValue Then
                                FormTop = PMainContainer.Top
                            Else
                                FormTop = XmlConvert.ToInt32(xReader.Value)
                            End If

                            xReader.MoveToAttribute("Left")
                            If XmlConvert.ToInt32(xReader.Value) = Integer.MinValue Then
                                FormLeft = PMainContainer.Left
                            Else
                                FormLeft = XmlConvert.ToInt32(xReader.Value)
                            End If

                            PMainContainer.Top = FormTop
                            PMainContainer.Left = FormLeft

                        End If

                        If PSaveFormSize Then

                            xReader.MoveToAttribute("Height")
                            If XmlConvert.ToInt32(xReader.Value) = Integer.MinValue Then
                                FormHeight = PMainContainer.Height
                            Else
                                FormHeight = XmlConvert.ToInt32(xReader.Value)
                            End If

                            xReader.MoveToAttribute("Width")
                            If XmlConvert.ToInt32(xReader.Value) = Integer.MinValue Then
                                FormWidth = PMainContainer.Width
                            Else
                                FormWidth = XmlConvert.ToInt32(xReader.Value)
                            End If

                            PMainContainer.Height = FormHeight
                            PMainContainer.Width = FormWidth

                            xReader.MoveToAttribute("WindowState")
                            If XmlConvert.ToInt32(xReader.Value) = Integer.MinValue Then
                                Select Case PMainContainer.WindowState
                                    Case FormWindowState.Normal
                                        FormState = 0
                                    Case FormWindowState.Minimized
                                        FormState = 1
                                    Case FormWindowState.Maximized
                                        FormState = 2
                                End Select
                            Else
                                FormState = XmlConvert.ToInt32(xReader.Value)
                            End If

                            ' Codes other than 0, 1 and 2 leave WindowState unchanged.
                            Select Case FormState
                                Case 0
                                    PMainContainer.WindowState = FormWindowState.Normal
                                Case 1
                                    PMainContainer.WindowState = FormWindowState.Minimized
                                Case 2
                                    PMainContainer.WindowState = FormWindowState.Maximized
                            End Select

                        End If

                        If PCatchResolutionChanges Then

                            ' Scaling here uses the primary screen, whereas DispSetChanged and
                            ' FormMove use the screen that holds the form.
                            NewScreen = Screen.PrimaryScreen.WorkingArea

                            xReader.MoveToAttribute("ScreenHeight")
                            If XmlConvert.ToInt32(xReader.Value) = Integer.MinValue Then
                                ScreenHeight = NewScreen.Height
                            Else
                                ScreenHeight = XmlConvert.ToInt32(xReader.Value)
                            End If

                            xReader.MoveToAttribute("ScreenWidth")
                            If XmlConvert.ToInt32(xReader.Value) = Integer.MinValue Then
                                ScreenWidth = NewScreen.Width
                            Else
                                ScreenWidth = XmlConvert.ToInt32(xReader.Value)
                            End If

                            ' Each factor is the current working area over the saved one; a saved
                            ' width of 1280 on a 1920-wide screen gives 1.5, so a left of 100
                            ' becomes 150.
                            VerticalFactor = Convert.ToDouble(NewScreen.Height) / Convert.ToDouble(ScreenHeight)
                            HorizontalFactor = Convert.ToDouble(NewScreen.Width) / Convert.ToDouble(ScreenWidth)

                            FormHeight = Convert.ToInt32(VerticalFactor * FormHeight)
                            FormWidth = Convert.ToInt32(HorizontalFactor * FormWidth)
                            FormTop = Convert.ToInt32(VerticalFactor * FormTop)
                            FormLeft = Convert.ToInt32(HorizontalFactor * FormLeft)

                            ' A minimized or maximized form keeps the scaled values only in the
                            ' fields until it is restored.
                            If FormState = 0 Then

                                PMainContainer.Height = FormHeight
                                PMainContainer.Width = FormWidth
                                PMainContainer.Top = FormTop
                                PMainContainer.Left = FormLeft

                            End If

                            ScreenHeight = NewScreen.Height
                            ScreenWidth = NewScreen.Width

                        End If

                    End If

                End While

            Catch

                ' Any exception while reading, such as an unreadable file or a bad attribute
                ' value, falls back to the form's current geometry scaled from ScreenStartSize.
                FormTop = PMainContainer.Top
                FormLeft = PMainContainer.Left
                FormHeight = PMainContainer.Height
                FormWidth = PMainContainer.Width

                Select Case PMainContainer.WindowState
                    Case FormWindowState.Normal
                        FormState = 0
                    Case FormWindowState.Minimized
                        FormState = 1
                    Case FormWindowState.Maximized
                        FormState = 2
                End Select

                ' Without a designer-stored start size, the current working area is used, which
                ' gives factors of 1 and leaves the form as it is.
                If PScreenStartSize.IsEmpty Then

                    PScreenStartSize = New Size(Screen.PrimaryScreen.WorkingArea.Size.Width, Screen.PrimaryScreen.WorkingArea.Size.Height)

                End If

                ScreenHeight = PScreenStartSize.Height
                ScreenWidth = PScreenStartSize.Width

                If PCatchResolutionChanges Then

                    DefaultScreen = Screen.PrimaryScreen.WorkingArea
                    ' Example: a form designed on a 1024x768 working area and run on 1280x960 is
                    ' scaled by 1.25 both ways.
                    DefaultVerticalFactor = Convert.ToDouble(DefaultScreen.Height) / Convert.ToDouble(ScreenHeight)
                    DefaultHorizontalFactor = Convert.ToDouble(DefaultScreen.Width) / Convert.ToDouble(ScreenWidth)

                    FormHeight = Convert.ToInt32(DefaultVerticalFactor * FormHeight)
                    FormWidth = Convert.ToInt32(DefaultHorizontalFactor * FormWidth)
                    FormTop = Convert.ToInt32(DefaultVerticalFactor * FormTop)
                    FormLeft = Convert.ToInt32(DefaultHorizontalFactor * FormLeft)

                    If FormState = 0 Then

                        PMainContainer.Height = FormHeight
                        PMainContainer.Width = FormWidth
                        PMainContainer.Top = FormTop
                        PMainContainer.Left = FormLeft

                    End If

                End If

            Finally

                ' Closes the reader on success and on failure alike.
                xReader.Close()

            End Try

            IsBusy = False

        End Sub

        ''' <summary>
        ''' Records left and top only for a normal-state form moved by the user, and adopts the
        ''' working-area size of the screen the form now sits on, so a later resolution change
        ''' scales from that screen.
        ''' </summary>
        Private Sub FormMove(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim NewScreen As Rectangle = Screen.FromControl(PMainContainer).WorkingArea

            If PMainContainer.WindowState = FormWindowState.Normal AndAlso Not IsBusy Then

                FormLeft = PMainContainer.Left
                FormTop = PMainContainer.Top

                If ScreenHeight <> NewScreen.Height OrElse ScreenWidth <> NewScreen.Width Then

                    ScreenHeight = NewScreen.Height
                    ScreenWidth = NewScreen.Width

                End If

            End If

        End Sub

        ''' <summary>
        ''' A normal-state resize after FormState was 1 or 2 means the form was just restored, so
        ''' the saved normal bounds are reapplied under IsBusy before being read back. Minimized or
        ''' maximized resizes only update FormState, which keeps the normal bounds intact for the
        ''' next restore. A normal-state resize while IsBusy is set changes nothing.
        ''' </summary>
        Private Sub FormResize(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If PMainContainer.WindowState = FormWindowState.Normal AndAlso Not IsBusy Then

                If FormState <> 0 Then

                    IsBusy = True
                    PMainContainer.Height = FormHeight
                    PMainContainer.Width = FormWidth
                    PMainContainer.Left = FormLeft
                    PMainContainer.Top = FormTop
                    IsBusy = False

                End If

                FormHeight = PMainContainer.Height
                FormWidth = PMainContainer.Width
                FormState = 0

            Else

                Select Case PMainContainer.WindowState
                    Case FormWindowState.Minimized
                        FormState = 1
                    Case FormWindowState.Maximized
                        FormState = 2
                End Select

            End If

        End Sub

        ''' <summary>
        ''' Only in design mode, and only with a site, does this return the designer's root
        ''' component as a Form; at run time it returns Nothing, and the handlers use PMainContainer
        ''' instead.
        ''' </summary>
        Private Function GetMainContainer() As Form

            Dim ctlMainContainer As Control = Nothing
            If Me.DesignMode AndAlso Not Me.Site Is Nothing Then

                Dim formDesignerHost As IDesignerHost = CType(Me.Site.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), IDesignerHost)
                If formDesignerHost IsNot Nothing Then

                    ctlMainContainer = CType(formDesignerHost.RootComponent, Control)

                End If
                ' CType throws if the root component is a Control that is not a Form.
                Return CType(ctlMainContainer, Form)

            End If

            Return Nothing

        End Function

        Private Sub InitializeComponent()

            components = New System.ComponentModel.Container

        End Sub

        ''' <summary>
        ''' Follows the designer's ShouldSerialize naming convention: ScreenStartSize is written to
        ''' designer code only when the primary working area now differs from the stored start size
        ''' in width or height.
        ''' </summary>
        Public Function ShouldSerializeScreenStartSize() As Boolean

            Dim tmpNewScreen As Rectangle = Screen.PrimaryScreen.WorkingArea

            If tmpNewScreen.Width = PScreenStartSize.Width Then

                If Not Screen.PrimaryScreen.WorkingArea.Height = PScreenStartSize.Height Then

                    Return True

                End If

            Else

                Return True

            End If

            Return False

        End Function

#End Region

#Region "Property's"

        ''' <summary>
        ''' Read by FormLoad, FormClosed and DispSetChanged; when it is off, FormClosed writes
        ''' Integer.MinValue for the screen size.
        ''' </summary>
        <DefaultValueAttribute(True), Browsable(True), Category("Options"), Description("Indicates whether the resolution changes will be catched.")> _
        Public Property CatchResolutionChanges() As Boolean

            Get

                Return PCatchResolutionChanges

            End Get
            Set(ByVal value As Boolean)

                PCatchResolutionChanges = value

            End Set

        End Property
        ''' <summary>
        ''' Only the first assignment takes effect and later ones are ignored. Event hooks are added
        ''' only outside design mode, and the getter goes through GetMainContainer rather than
        ''' returning the stored form.
        ''' </summary>
        <Browsable(False)> _
        Public Property MainContainer() As Form

            Get

                Return GetMainContainer()

            End Get
            Set(ByVal value As Form)

                If PMainContainer Is Nothing Then

                    PMainContainer = value

                    If Not Me.DesignMode Then

                        AddHandler PMainContainer.Load, New EventHandler(AddressOf FormLoad)
                        AddHandler PMainContainer.Move, New EventHandler(AddressOf FormMove)
                        AddHandler PMainContainer.Resize, New EventHandler(AddressOf FormResize)

                        AddHandler PMainContainer.Closed, New EventHandler(AddressOf FormClosed)
                        ' This static event is the one that Dispose must remove.
                        AddHandler SystemEvents.DisplaySettingsChanged, New EventHandler(AddressOf DispSetChanged)
                    End If

                End If

            End Set

        End Property
        ''' <summary>
        ''' The getter reports the design-time root form's client size; the setter replaces the
        ''' stored size only while it still has a zero height or width.
        ''' </summary>
        <Browsable(False)> Public Property MainContainerStartSize() As Size

            Get

                Return GetMainContainer.ClientSize

            End Get
            Set(ByVal value As Size)

                If PMainContainerStartSize.Height = 0 OrElse PMainContainerStartSize.Width = 0 Then

                    PMainContainerStartSize = value

                End If

            End Set

        End Property
        <DefaultValueAttribute(True), Browsable(True), Category("Options"), Description("Indicates whether the form's position will be saved.")> _
        Public Property SaveFormPosition() As Boolean

            Get

                Return PSaveFormPosition

            End Get
            Set(ByVal value As Boolean)

                PSaveFormPosition = value

            End Set

        End Property
        <DefaultValueAttribute(True), Browsable(True), Category("Options"), Description("Indicates whether the form's size will be saved.")> _
        Public Property SaveFormSize() As Boolean

            Get

                Return PSaveFormSize

            End Get
            Set(ByVal value As Boolean)

                PSaveFormSize = value

            End Set

        End Property
        ''' <summary>
        ''' The getter always reports the primary screen's current working area, so the designer
        ''' captures the design-time size; the setter stores it for FormLoad's fallback scaling.
        ''' </summary>
        <Browsable(False)> Public Property ScreenStartSize() As Size

            Get

                Dim rec As Rectangle = Screen.PrimaryScreen.WorkingArea
                Return rec.Size

            End Get
            Set(ByVal value As Size)

                PScreenStartSize = value

            End Set

        End Property

#End Region

    End Class

    ''' <summary>
    ''' Carries the working-area height and width from before and after a display change;
    ''' DispSetChanged fills all four.
    ''' </summary>
    Public Class ResolutionChangedEventArgs
        Inherits EventArgs

#Region "Member variabeles"

        Private PNewHeight As Integer
        Private PNewWidth As Integer
        Private POldHeight As Integer
        Private POldWidth As Integer

#End Region

#Region "Property's"

        Public Property NewHeight() As Integer

            Get

                Return PNewHeight

            End Get
            Set(ByVal value As Integer)

                PNewHeight = value

            End Set

        End Property
        Public Property NewWidth() As Integer

            Get

                Return PNewWidth

            End Get
            Set(ByVal value As Integer)

                PNewWidth = value

            End Set

        End Property
        Public Property OldHeight() As Integer

            Get

                Return POldHeight

            End Get
            Set(ByVal value As Integer)

                POldHeight = value

            End Set

        End Property
        Public Property OldWidth() As Integer

            Get

                Return POldWidth

            End Get
            Set(ByVal value As Integer)

                POldWidth = value

            End Set

        End Property

#End Region

    End Class
#End Region

End Namespace

' Keeps a container's child controls in proportion as the container is resized: each tracked
' control's position, size, font size, optionally its image, and any named extra properties are
' scaled from baseline values. The main container's client size when it starts is the reference
' size. The MainContainer setter registers existing children through ControlAdded and hooks the
' container's Resize event. Each resize then runs three passes over the SLControls list under a
' lock. CheckChangedValues rebuilds baselines for anything changed outside the resizer,
' ResizeSingleControl applies the new scales, and RecordLastValues snapshots the result.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Drawing

Namespace Win.UI.SizeLib
    <Designer(GetType(SLResizerComponentDesigner)), _
        ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.SLResizer.ico")> _
    Public Class SLResizer
        Inherits Component
        Implements ISupportInitialize, IExtenderProvider

#Region "Fields"
        Private components As Container
        ''' <summary>
        ''' Font scaling factor for the current resize: the smaller of XScale and YScale, so text
        ''' never grows faster than the tighter dimension.
        ''' </summary>
        Private FontScale As Double = 1
        Private Initializing As Boolean
        ''' <summary>
        ''' Scales that were in effect when the Last* values of each control were recorded.
        ''' CheckChangedValues divides by these to turn a current value back into an unscaled
        ''' baseline, so they must only be updated after that pass has run.
        ''' </summary>
        Private LastFontScale As Double = 1
        Private LastXScale As Double = 1
        Private LastYScale As Double = 1
        ''' <summary>
        ''' Every tracked control entry, holding its resize options, baseline (First*) values and
        ''' last applied (Last*) values. Resize passes and EndInit lock this object while iterating.
        ''' </summary>
        Protected PControls As New SLControls
        Protected PEnabled As Boolean = True
        Protected PMainContainer As Control
        ''' <summary>
        ''' Reference size that current client sizes are divided by; while either dimension is 0,
        ''' ResizeControls does nothing.
        ''' </summary>
        Protected PMainContainerStartSize As New Size(0, 0)
        ''' <summary>
        ''' Bitmaps this resizer created and assigned to Image properties, so only these are
        ''' disposed when replaced and an image supplied by the application is never disposed here.
        ''' </summary>
        Private ScaledImages As New HashSet(Of Image)
        ''' <summary>
        ''' Ratio of current to starting client width (XScale) or height (YScale), recomputed by
        ''' CalculateScales on each resize.
        ''' </summary>
        Private XScale As Double = 1
        Private YScale As Double = 1
#End Region

#Region "Public Events"


        ''' <summary>
        ''' Raised once per effective resize after all controls are updated, carrying the new X, Y
        ''' and font scales.
        ''' </summary>
        <Category("Resize"), Description("Occurs after the main container has been resized."), Browsable(True)> _
        Public Event AfterResize(ByVal sender As Object, ByVal e As AfterResizeEventArgs)

        ''' <summary>
        ''' Raised per control before values are applied; e is ByRef, so a handler can alter the
        ''' proposed values or set Ignore to leave the control untouched.
        ''' </summary>
        <Category("Resize"), Description("Occurs just before a control is being resized."), Browsable(True)> _
        Public Event BeforeResizeControl(ByVal sender As Object, ByRef e As BeforeResizeControlEventArgs)

#End Region

#Region "Public Methods"

        Public Sub New()
            ' This call is required by the Windows.Forms Component Designer.
            InitializeComponent()
        End Sub

        Public Sub New(ByVal container As IContainer)
            ' Required for Windows.Forms Class Composition Designer support
            container.Add(Me)

            InitializeComponent()
        End Sub

        ''' <summary>
        ''' While Initializing is set, Properties_CollectionChanged ignores added items, so items
        ''' loaded during designer initialization are only processed once in EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            Me.Initializing = True
        End Sub

        ''' <summary>
        ''' Only controls already tracked in PControls are extended; null and non-Control objects
        ''' are rejected.
        ''' </summary>
        Public Function CanExtend(ByVal extendee As Object) As Boolean Implements System.ComponentModel.IExtenderProvider.CanExtend
            If extendee Is Nothing Then Return False
            If Not (TypeOf extendee Is Control) Then Return False
            If Not PControls.ContainsControl(DirectCast(extendee, Control)) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' At runtime, finishes setup after the designer has loaded everything. Each named property
        ''' item is initialized, and then baselines are captured from the control's current values.
        ''' Clearing Initializing afterwards lets later property additions be handled immediately.
        ''' </summary>
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Dim SLControl As SLControl

            If Not DesignMode Then
                SyncLock PControls
                    For Each SLControl In PControls
                        SyncLock SLControl.Properties
                            Dim PropertyItem As SLPropertyItem
                            For Each PropertyItem In SLControl.Properties
                                ' Items with a blank or whitespace property name are skipped here
                                ' and in every other pass over Properties.
                                If PropertyItem.Property.Trim <> String.Empty Then
                                    PropertyItem.InitializeItem()
                                End If
                            Next
                        End SyncLock

                        ' LastXScale is still 1 at this point, so each First* baseline becomes the
                        ' control's current value wherever it differs from the Last* value.
                        Me.CheckChangedValues(SLControl)
                    Next
                End SyncLock
            End If

            Me.Initializing = False
        End Sub

        <Category("SLResizer"), _
        Description("Indicates the details on how the control will be resized by Klik! Resizer component.")> _
        Public Function GetResizer(MyControl As Control) As SLControl
            Return Me.PControls.FromControl(MyControl)
        End Function

        Public Sub SetResizer(MyControl As Control, sLControl As SLControl)
            Dim C As SLControl
            C = Me.PControls.FromControl(MyControl)
        End Sub

        Public Function ShouldSerializeResizer(MyControl As Control) As Boolean
            Return False
        End Function

#End Region

#Region "Public Properties"


        ''' <summary>
        ''' Indicates details regarding the resizing in the MySLControl object. This property is read only.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Controls() As SLControls
            Get
                Return Me.PControls
            End Get
            Set(Value As SLControls)
                Me.PControls = Value
            End Set
        End Property
        <Category("Options"), _
        Description("Indicates whether the control is enabled."), _
        DefaultValue(True)> _
        Public Property Enabled() As Boolean
            Get
                Return PEnabled
            End Get
            Set(ByVal Value As Boolean)
                ' Only a change from disabled to enabled resets state. Setting every Last* value
                ' to MinValue makes the next CheckChangedValues treat every value as changed. The
                ' baselines are then rebuilt from where the controls ended up while the resizer
                ' was off.
                If Not PEnabled Then
                    If Value Then
                        'If Disabled SLResizer object from event on, reset values
                        Me.CalculateScales()
                        For Each sLControl As SLControl In PControls
                            sLControl.LastTop = Integer.MinValue
                            sLControl.LastLeft = Integer.MinValue
                            sLControl.LastHeight = Integer.MinValue
                            sLControl.LastWidth = Integer.MinValue
                            sLControl.LastFontSize = Single.MinValue
                        Next
                    End If
                End If
                PEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' The main container the controls reside on.
        ''' </summary>
        ''' <remarks>MainContainer, e.g. Form, usercontrol, container object e.g. Panel, GroupBox </remarks>
        <Browsable(False)> _
        Public Property MainContainer() As Control
            Get
                ' Reports the designer's root component, which GetMainContainer only finds in
                ' design mode; resizing itself works from PMainContainer.
                Return Me.GetMainContainer()
            End Get
            Set(Value As Control)
                ' Only the first non-null assignment takes effect; later assignments are ignored,
                ' so the handlers below are never attached twice.
                If Me.PMainContainer Is Nothing AndAlso Value IsNot Nothing Then
                    Me.PMainContainer = Value
                    If Not DesignMode Then
                        ' Add any initial controls.
                        Dim C As Control
                        ' Existing children are registered through the same path as controls added
                        ' later, which also hooks their nested children recursively.
                        For Each C In PMainContainer.Controls
                            ControlAdded(Me, New ControlEventArgs(C))
                        Next

                        ' Listen to future changes to the Form.
                        AddHandler PMainContainer.ControlAdded, AddressOf ControlAdded
                        ' Removing a child from the container drops its entry, so it is no longer
                        ' scaled.
                        AddHandler PMainContainer.ControlRemoved, AddressOf ControlRemoved

                        ' Sync to the size of the form when it is resized.
                        AddHandler PMainContainer.Resize, AddressOf ResizeControls
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates the size of MainContainer before any resizing
        ''' </summary>
        <Browsable(False)> _
        Public Property MainContainerStartSize() As Size
            Get
                Return Me.GetMainContainer.ClientSize
            End Get
            Set(Value As Size)
                ' The stored size is the denominator of every scale. For example, a start width of
                ' 400 and a client width of 600 give XScale 1.5.
                Me.PMainContainerStartSize = Value
            End Set
        End Property

#End Region

#Region "Private Methods"

        Private Sub CalculateScales()
            ' Calculate the scales based on the original and current sizes.
            Me.XScale = PMainContainer.ClientSize.Width / Me.PMainContainerStartSize.Width
            Me.YScale = PMainContainer.ClientSize.Height / Me.PMainContainerStartSize.Height

            If Me.XScale > Me.YScale Then
                Me.FontScale = Me.YScale
            Else
                Me.FontScale = Me.XScale
            End If
        End Sub

        ''' <summary>
        ''' Walks the control tree depth first and registers each control again through
        ''' ControlAdded, which adds entries only for controls not yet tracked.
        ''' </summary>
        Private Sub CheckAddedControls(MainControl As Control)
            For Each c As Control In MainControl.Controls
                ' Only sited controls, which are placed through a designer, are registered;
                ' unsited children and their subtrees are skipped.
                If c.Site IsNot Nothing Then
                    Me.ControlAdded(c.Parent, New ControlEventArgs(c))
                    ' A UserControl's own children are not walked, so the resizer does not scale
                    ' controls that live inside a user control.
                    If c.Controls.Count > 0 = True AndAlso TypeOf (c) Is UserControl = False Then
                        CheckAddedControls(c)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Detects values changed outside the resizer and rebuilds the baselines from them. Each
        ''' current value is compared with its Last* snapshot; if it differs, the value is divided
        ''' by the scale that was in effect then. Example: LastXScale 1.5 and a Left moved by code
        ''' to 150 give FirstLeft 100. A later XScale of 2 then places the control at 200.
        ''' </summary>
        Friend Sub CheckChangedValues(MySLControl As SLControl)
            'Expando has a problem with the font property, therefore special treatment is used

            Dim Expanded As Boolean


            ' Both the control and the main container must be set; otherwise nothing is checked.
            If MySLControl.Control IsNot Nothing AndAlso PMainContainer IsNot Nothing Then

                ' Resize control
                If MySLControl.ResizeHorizontally Then
                    If MySLControl.Control.Left <> MySLControl.LastLeft Then
                        ' Fix truncates toward zero, so 151 / 1.5 = 100.67 becomes a baseline of
                        ' 100.
                        MySLControl.FirstLeft = CInt(Fix(MySLControl.Control.Left / Me.LastXScale))
                    End If
                    If MySLControl.Control.Width <> MySLControl.LastWidth Then
                        MySLControl.FirstWidth = CInt(Fix(MySLControl.Control.Width / Me.LastXScale))
                    End If
                End If

                If MySLControl.ResizeVertically Then
                    If MySLControl.Control.Top <> MySLControl.LastTop Then
                        MySLControl.FirstTop = CInt(Fix(MySLControl.Control.Top / Me.LastYScale))
                    End If
                    If MySLControl.Control.Height <> MySLControl.LastHeight Then
                        MySLControl.FirstHeight = CInt(Fix(MySLControl.Control.Height / Me.LastYScale))
                    End If
                End If

                ' Resize font
                If MySLControl.ResizeFont Then
                    Expanded = False


                    ' For the third-party control types matched by this name, the Font property
                    ' may not be browsable. In that case the size is read from
                    ' Appearance.FontData.SizeInPoints, which CheckFontDataProperty locates once
                    ' per control.
                    If MySLControl.Control.GetType.FullName.IndexOf("Infragistics") > -1 Then
                        Dim Property1 As PropertyDescriptor = TypeDescriptor.GetProperties(MySLControl.Control)("Font")
                        If Property1.IsBrowsable = False Then
                            'not browsable
                            'Expando control
                            If Not MySLControl.FontDataPropertyChecked Then
                                Me.CheckFontDataProperty(MySLControl)
                            End If
                            If MySLControl.HasFontDataProperty Then
                                Expanded = True
                                Dim MySize As Single = Convert.ToSingle(MySLControl.SizeInPointsProperty.GetValue(MySLControl.FontDataProperty))
                                ' A stored size of 0 is replaced by the default font size of a
                                ' freshly created Control, so the baseline is never 0.
                                If MySize = 0 Then
                                    Dim C As New Control
                                    MySize = C.Font.Size
                                    C.Dispose()
                                End If
                                ' Divides by LastFontScale, just as positions are divided by the
                                ' last X or Y scale.
                                If MySize <> MySLControl.LastFontSize Then
                                    MySLControl.FirstFontSize = CSng(MySize / Me.LastFontScale)
                                End If
                            End If
                        End If
                    End If


                    ' Controls without the FontData path, or outside the matched types, use the
                    ' ordinary Font.Size.
                    If Not Expanded Then

                        If MySLControl.Control.Font.Size <> MySLControl.LastFontSize Then
                            MySLControl.FirstFontSize = CSng(MySLControl.Control.Font.Size / Me.LastFontScale)
                        End If
                    End If
                End If

                ' Resize image
                If MySLControl.ResizeImage AndAlso MySLControl.HasImageProperty AndAlso
                    MySLControl.Image Is Nothing Then
                    ' The image is looked up only while no source image is stored. The clone kept
                    ' in Image is the source for every later rescale, so repeated resizing never
                    ' compounds quality loss.
                    MySLControl.ImageProperty = TypeDescriptor.GetProperties(MySLControl.Control)("Image")
                    If MySLControl.ImageProperty IsNot Nothing Then
                        Dim ImageProperty As Object = MySLControl.ImageProperty.GetValue(MySLControl.Control)
                        If ImageProperty IsNot Nothing Then
                            MySLControl.Image = DirectCast(DirectCast(ImageProperty, Image).Clone, Image)
                        End If
                    Else
                        ' A control with no Image property is marked so the lookup is not repeated
                        ' on later passes.
                        MySLControl.HasImageProperty = False
                    End If
                End If

                ' Resize additional properties
                For Each MyPropertyItem As SLPropertyItem In MySLControl.Properties
                    If MyPropertyItem.Property.Trim <> String.Empty Then
                        ' Extra property items use the same last scales to rebuild their own
                        ' baselines.
                        MyPropertyItem.CheckChangedValue(Me.LastXScale, Me.LastYScale, Me.LastFontScale)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Brings the tracked list in line with the current tree: newly sited controls are added,
        ''' then entries whose control is no longer below MainControl are removed.
        ''' </summary>
        Friend Sub CheckControls(MainControl As Control)
            Dim i As Integer
            Me.CheckAddedControls(MainControl)

            'Next, see if any controls need to by removed
            i = 0
            Do While i <= PControls.Count - 1
                If Not ControlExists(MainControl, PControls(i)) Then
                    PControls.Remove(PControls(i))
                    ' After a removal the next entry has shifted into index i, so i is stepped
                    ' back before the increment to check that slot again.
                    i -= 1
                End If
                i += 1
            Loop
        End Sub

        ''' <summary>
        ''' Follows Appearance, then FontData, then SizeInPoints through TypeDescriptor. The font
        ''' data object and its descriptor are stored only if every step is found.
        ''' </summary>
        Private Sub CheckFontDataProperty(MySLControl As SLControl)
            Dim mAppearanceDescriptor As PropertyDescriptor
            mAppearanceDescriptor = TypeDescriptor.GetProperties(MySLControl.Control)("Appearance")
            If mAppearanceDescriptor IsNot Nothing Then
                Dim mAppearance As Object
                mAppearance = mAppearanceDescriptor.GetValue(MySLControl.Control)
                Dim mFontDataDescriptor As PropertyDescriptor = TypeDescriptor.GetProperties(mAppearance)("FontData")
                If mFontDataDescriptor IsNot Nothing Then
                    Dim mFontData As Object
                    mFontData = mFontDataDescriptor.GetValue(mAppearance)
                    Dim mSizeInPointsDescriptor As PropertyDescriptor = TypeDescriptor.GetProperties(mFontData)("SizeInPoints")
                    If mSizeInPointsDescriptor IsNot Nothing Then
                        MySLControl.HasFontDataProperty = True
                        MySLControl.FontDataProperty = mFontData
                        MySLControl.SizeInPointsProperty = mSizeInPointsDescriptor
                    End If
                End If
            End If
            ' Set whether or not the lookup succeeded, so a control without the path is not probed
            ' again.
            MySLControl.FontDataPropertyChecked = True
        End Sub


        ''' <summary>
        ''' Registers a control, or rebinds an existing entry to it. The same handler serves the
        ''' main container's and every nested control's ControlAdded event, and it is also called
        ''' directly for initial children.
        ''' </summary>
        Private Sub ControlAdded(sender As Object, e As ControlEventArgs)
            ' MdiClient areas are never tracked.
            If TypeOf e.Control IsNot MdiClient Then
                Dim SLControl As New SLControl

                ' A new entry starts with position, size and font scaling on and a 0,0 font size
                ' range, which means no font size limit.
                If Not PControls.ContainsControl(e.Control) Then
                    ' Add default resize options.
                    SLControl.Control = e.Control
                    SLControl.Resize = True
                    SLControl.ResizeFont = True
                    SLControl.ResizeHorizontally = True
                    SLControl.ResizeVertically = True
                    SLControl.FontSize = New SLFontSize(0, 0)
                    AddHandler SLControl.Properties.CollectionChanged, AddressOf Properties_CollectionChanged
                    PControls.Add(SLControl)
                Else
                    ' An existing entry came from designer serialization. Its CollectionChanged
                    ' handler is attached again because that handler is not restored with the
                    ' entry.
                    SLControl = PControls.FromControl(e.Control)

                    ' Restore event handlers, as DesignerSerializationVisiblityHidden() will set to nothing
                    AddHandler SLControl.Properties.CollectionChanged, AddressOf Properties_CollectionChanged

                    ' Special case: control may have been added by using .Add() rather than added to tabpage
                    ' collection in InitializeComponent.
                    If DesignMode = False Then
                        ' At runtime, a control raised from these tab page types whose entry is
                        ' already bound to a control is left as is and not hooked again.
                        If sender.GetType.ToString = "Infragistics.Win.UltraWinTabControl.UltraTabPageControl" OrElse
                            sender.GetType.ToString = "Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage" Then
                            If SLControl.Control IsNot Nothing Then
                                Return
                            End If
                        End If
                    End If

                End If

                ' At runtime the entry is bound to the control. A baseline is then captured at the
                ' current last scales, and Last* values are recorded so the next resize starts
                ' from them.
                If Not DesignMode Then
                    SLControl.Control = e.Control
                    Me.CheckChangedValues(SLControl)
                    Me.RecordLastValues(SLControl)
                    'The check if Form or UserControl is needed so that a form is not added
                    'If two instances are present onscreen at the same time
                    ' Watch for when controls are merged or moved.
                    If TypeOf e.Control IsNot Form AndAlso TypeOf e.Control IsNot UserControl Then
                        ' Nested containers are watched too, so controls added to a panel or group
                        ' box later are also tracked. Forms and user controls are excluded.
                        AddHandler e.Control.ControlAdded, AddressOf ControlAdded
                        AddHandler e.Control.ControlRemoved, AddressOf ControlRemoved
                        For Each CheckControl As Control In e.Control.Controls
                            ControlAdded(e.Control, New ControlEventArgs(CheckControl))
                        Next
                    End If

                End If
            End If
        End Sub

        ''' <summary>
        ''' Depth-first search by reference through the whole subtree, stopping at the first match.
        ''' </summary>
        Private Function ControlExists(MainControl As Control, MySLControl As SLControl) As Boolean
            Dim Exists As Boolean = False
            For i As Integer = 0 To MainControl.Controls.Count - 1
                If MainControl.Controls(i) Is MySLControl.Control Then
                    Return True
                Else
                    If MainControl.Controls(i).Controls.Count > 0 Then
                        Exists = Me.ControlExists(MainControl.Controls(i), MySLControl)
                        If Exists Then
                            Return True
                        End If
                    End If
                End If
            Next

            Return Exists
        End Function

        Private Sub ControlRemoved(sender As Object, e As ControlEventArgs)
            ' Removal is honored in design mode and for every sender except the two tab page
            ' types. Controls moved between those tab pages at runtime therefore keep their
            ' entries.
            If DesignMode OrElse (DirectCast(sender, Control).GetType.ToString <> "Infragistics.Win.UltraWinTabControl.UltraTabPageControl" AndAlso
                DirectCast(sender, Control).GetType.ToString <> "Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage") Then

                If PControls.ContainsControl(e.Control) Then
                    Dim SLControl As SLControl = PControls.FromControl(e.Control)

                    ' Remove event handlers; these cause errors during serialization.
                    ' The event will be re-added when deserialized, anyway.
                    RemoveHandler SLControl.Properties.CollectionChanged, AddressOf Properties_CollectionChanged

                    PControls.Remove(SLControl)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Unhooks every handler attached by the MainContainer setter and ControlAdded, then
        ''' disposes each entry, before the base component is disposed.
        ''' </summary>
        Protected Overloads Overrides Sub Dispose(disposing As Boolean)
            ' Remove handlers for the designer events.
            If disposing Then
                If Me.PMainContainer IsNot Nothing Then
                    RemoveHandler PMainContainer.ControlAdded, AddressOf ControlAdded
                    RemoveHandler PMainContainer.ControlRemoved, AddressOf ControlRemoved
                    RemoveHandler PMainContainer.Resize, AddressOf ResizeControls
                End If

                Dim i As Integer

                For i = 0 To PControls.Count - 1
                    If PControls.Item(i).Control IsNot Nothing Then
                        RemoveHandler PControls.Item(i).Control.ControlAdded, AddressOf ControlAdded
                        RemoveHandler PControls.Item(i).Control.ControlRemoved, AddressOf ControlRemoved
                    End If
                Next

                SyncLock PControls
                    For Each sLControl As SLControl In PControls
                        sLControl.Dispose()
                    Next
                End SyncLock


                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Function GetMainContainer() As Control
            Dim RetControl As Control = Nothing

            ' In design mode the designer host's root component is the form or user control being
            ' edited. Outside design mode, or without a site or host, Nothing is returned.
            If DesignMode AndAlso Site IsNot Nothing Then
                ' Get the Control to the designer - it'll be the Form or User Control, etc.
                Dim Host As IDesignerHost

                Host = DirectCast(Site.GetService(GetType(IDesignerHost)), IDesignerHost)
                If Host IsNot Nothing Then
                    RetControl = DirectCast(Host.RootComponent, Control)
                End If
            End If

            Return RetControl
        End Function

        Private Sub InitializeComponent()
            'InitializeComponent() is required by the Windows.Forms Component Designer
            components = New Container
        End Sub


        ''' <summary>
        ''' Runs only at runtime after EndInit, and only for additions. A newly added item is
        ''' initialized against its control and immediately brought in line with the current last
        ''' scales.
        ''' </summary>
        Private Sub Properties_CollectionChanged(sender As Object, e As CollectionChangeEventArgs)
            ' Catch PropertyItems being added and watch them.
            If Not Initializing AndAlso Not DesignMode AndAlso e.Action = CollectionChangeAction.Add Then
                ' Assumes the array CANNOT shrink.
                Dim newItem As SLPropertyItem = DirectCast(e.Element, SLPropertyItem)
                'Check that the new control actually HAS a property of this name
                newItem.InitializeItem()
                ' Resize this top-level control.
                newItem.CheckChangedValue(Me.LastXScale, Me.LastYScale, Me.LastFontScale)

            End If
        End Sub

        ''' <summary>
        ''' Snapshots what the control shows now, so the next CheckChangedValues can tell which
        ''' values were changed by something else.
        ''' </summary>
        Friend Sub RecordLastValues(MySLControl As SLControl)
            If MySLControl.Control IsNot Nothing AndAlso PMainContainer IsNot Nothing Then
                MySLControl.LastHeight = MySLControl.Control.Height
                MySLControl.LastWidth = MySLControl.Control.Width
                MySLControl.LastLeft = MySLControl.Control.Left
                MySLControl.LastTop = MySLControl.Control.Top

                ' The font size is read from the same source CheckChangedValues compares with,
                ' FontData when present and Font otherwise.
                If MySLControl.HasFontDataProperty Then
                    MySLControl.LastFontSize = Convert.ToSingle(MySLControl.SizeInPointsProperty.GetValue(MySLControl.FontDataProperty))
                Else
                    MySLControl.LastFontSize = MySLControl.Control.Font.Size
                End If

                ' Record additional properties
                For Each MyPropertyItem As SLPropertyItem In MySLControl.Properties
                    If MyPropertyItem.Property.Trim <> String.Empty Then
                        MyPropertyItem.RecordLastValue()
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Handles the main container's Resize event. It exits early when the resizer is disabled,
        ''' the start size or container has a zero dimension (which also avoids dividing by zero in
        ''' CalculateScales), or there are no child controls.
        ''' </summary>
        Private Sub ResizeControls(sender As Object, e As EventArgs)
            If PEnabled AndAlso PMainContainerStartSize.Width <> 0 AndAlso PMainContainerStartSize.Height <> 0 AndAlso
                PMainContainer.Height <> 0 AndAlso PMainContainer.Width <> 0 AndAlso PMainContainer.Controls.Count <> 0 Then


                ' A minimized form is skipped, so its minimized size never becomes a scale.
                If TypeOf PMainContainer IsNot Form OrElse
                    DirectCast(PMainContainer, Form).WindowState <> FormWindowState.Minimized Then


                    ' Check if control has not been resized
                    Me.CalculateScales()
                    ' If none of the three scales changed since the last pass, controls are left
                    ' untouched.
                    If Me.XScale <> Me.LastXScale OrElse Me.YScale <> Me.LastYScale OrElse FontScale <> Me.LastFontScale Then

                        Dim control As SLControl
                        ' Interate backwards to:
                        ' a) Put the Z-order back to the correct sequence
                        ' b) Accomodate controls that are repositioned when a control has its location changed.
                        SyncLock PControls
                            For i As Integer = PControls.Count - 1 To 0 Step -1
                                control = PControls(i)
                                CheckChangedValues(control)
                            Next

                            'Resize the controls
                            For i As Integer = PControls.Count - 1 To 0 Step -1
                                control = PControls(i)
                                ResizeSingleControl(control)
                            Next

                            ' Assume the sizes have been changed.
                            For i As Integer = PControls.Count - 1 To 0 Step -1
                                control = PControls(i)
                                RecordLastValues(control)
                            Next
                        End SyncLock

                        ' Notify if necessary.
                        RaiseEvent AfterResize(Me, New AfterResizeEventArgs(Me.XScale, Me.YScale, FontScale))

                        ' Assume the sizes have been changed.
                        Me.LastXScale = XScale
                        ' The scales just applied become the last scales only after all three
                        ' passes and the event, because CheckChangedValues must divide by the
                        ' previous scales.
                        Me.LastYScale = YScale
                        Me.LastFontScale = FontScale


                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Computes proposed values from the baselines and offers them to BeforeResizeControl
        ''' handlers. Unless a handler sets Ignore, it applies them within the entry's size, font
        ''' and image limits.
        ''' </summary>
        Friend Sub ResizeSingleControl(MySLControl As SLControl)
            Dim ResizeEventArgs As New BeforeResizeControlEventArgs

            ' Entries with Resize off, or with no control or main container, are left alone.
            If MySLControl.Control IsNot Nothing AndAlso PMainContainer IsNot Nothing AndAlso MySLControl.Resize Then
                ResizeEventArgs.CurrentControl = MySLControl.Control

                ' Resize control
                If MySLControl.ResizeHorizontally Then
                    ' Math.Round rounds halves to even: a scale of 1.5 on a baseline of 5 gives
                    ' 7.5, which rounds to 8, and on 3 gives 4.5, which rounds to 4.
                    ResizeEventArgs.NewLeft = Math.Round(Me.XScale * MySLControl.FirstLeft)
                    ResizeEventArgs.NewWidth = Math.Round(Me.XScale * MySLControl.FirstWidth)
                Else
                    ' An axis that is not scaled proposes its last recorded values, so handlers
                    ' always receive a complete set.
                    ResizeEventArgs.NewLeft = MySLControl.LastLeft
                    ResizeEventArgs.NewWidth = MySLControl.LastWidth
                End If

                If MySLControl.ResizeVertically Then
                    ResizeEventArgs.NewTop = Math.Round(Me.YScale * MySLControl.FirstTop)
                    ResizeEventArgs.NewHeight = Math.Round(Me.YScale * MySLControl.FirstHeight)
                Else
                    ResizeEventArgs.NewTop = MySLControl.LastTop
                    ResizeEventArgs.NewHeight = MySLControl.LastHeight
                End If

                ' Resize font
                If MySLControl.ResizeFont Then
                    ' Example: a FirstFontSize of 8 and a FontScale of 1.5 propose 12.
                    ResizeEventArgs.NewFontSize = Me.FontScale * MySLControl.FirstFontSize
                Else
                    ResizeEventArgs.NewFontSize = MySLControl.LastFontSize
                End If

                ' Resize image
                If MySLControl.ResizeImage AndAlso MySLControl.ImageProperty IsNot Nothing AndAlso
                    MySLControl.Image IsNot Nothing Then
                    ' Scaled from the stored original clone. Convert.ToInt32 also rounds halves to
                    ' even, so a 15-pixel width at scale 1.5 gives 22.
                    Dim NewSize As Size = _
                        New Size(Convert.ToInt32(MySLControl.Image.Width * Me.XScale), _
                            Convert.ToInt32(MySLControl.Image.Height * Me.YScale))

                    ' A limit of 0 disables that bound. Only one bound per dimension can apply
                    ' because the checks are exclusive.
                    If MySLControl.ImageSize.Maximum.Width > 0 AndAlso NewSize.Width > MySLControl.ImageSize.Maximum.Width Then
                        NewSize.Width = MySLControl.ImageSize.Maximum.Width
                    ElseIf MySLControl.ImageSize.Minimum.Width > 0 AndAlso NewSize.Width < MySLControl.ImageSize.Minimum.Width Then
                        NewSize.Width = MySLControl.ImageSize.Minimum.Width
                    End If

                    If MySLControl.ImageSize.Maximum.Height > 0 AndAlso NewSize.Height > MySLControl.ImageSize.Maximum.Height Then
                        NewSize.Height = MySLControl.ImageSize.Maximum.Height
                    ElseIf MySLControl.ImageSize.Minimum.Height > 0 AndAlso NewSize.Height < MySLControl.ImageSize.Minimum.Height Then
                        NewSize.Height = MySLControl.ImageSize.Minimum.Height
                    End If

                    ResizeEventArgs.NewImageSize = NewSize
                End If
                ' Cleared before raising, so Ignore is only true when a handler sets it.
                ResizeEventArgs.Ignore = False
                ' Notify if necessary.
                RaiseEvent BeforeResizeControl(Me, ResizeEventArgs)

                ' Left and Top are applied as proposed. Width and Height are clamped to
                ' ControlSize after the event, so even values changed by a handler respect the
                ' limits.
                If Not ResizeEventArgs.Ignore Then
                    ' Now, set the positions and sizes.
                    If MySLControl.ResizeHorizontally Then
                        MySLControl.Control.Left = CInt(Fix(ResizeEventArgs.NewLeft))

                        If ResizeEventArgs.NewWidth > MySLControl.ControlSize.Maximum.Width AndAlso
                            MySLControl.ControlSize.Maximum.Width > 0 Then
                            ResizeEventArgs.NewWidth = MySLControl.ControlSize.Maximum.Width
                        ElseIf ResizeEventArgs.NewWidth < MySLControl.ControlSize.Minimum.Width AndAlso
                            MySLControl.ControlSize.Minimum.Width > 0 Then
                            ResizeEventArgs.NewWidth = MySLControl.ControlSize.Minimum.Width
                        End If

                        MySLControl.Control.Width = CInt(Fix(ResizeEventArgs.NewWidth))
                    End If

                    If MySLControl.ResizeVertically Then
                        MySLControl.Control.Top = CInt(Fix(ResizeEventArgs.NewTop))

                        If ResizeEventArgs.NewHeight > MySLControl.ControlSize.Maximum.Height AndAlso
                            MySLControl.ControlSize.Maximum.Height > 0 Then
                            ResizeEventArgs.NewHeight = MySLControl.ControlSize.Maximum.Height
                        ElseIf ResizeEventArgs.NewHeight < MySLControl.ControlSize.Minimum.Height AndAlso
                            MySLControl.ControlSize.Minimum.Height > 0 Then
                            ResizeEventArgs.NewHeight = MySLControl.ControlSize.Minimum.Height
                        End If

                        MySLControl.Control.Height = CInt(Fix(ResizeEventArgs.NewHeight))
                    End If

                    If MySLControl.ResizeFont AndAlso ResizeEventArgs.NewFontSize > 0 AndAlso
                        TypeOf MySLControl.Control IsNot UserControl AndAlso TypeOf MySLControl.Control IsNot Form Then
                        'Get The adjusted font size
                        Dim MySize As Single
                        MySize = 0
                        ' A Maximum or Minimum of 0 means no bound. Example: a proposal of 12 with
                        ' Maximum 10 applies 10.
                        If MySLControl.FontSize.Maximum > 0 AndAlso ResizeEventArgs.NewFontSize > MySLControl.FontSize.Maximum Then
                            MySize = MySLControl.FontSize.Maximum
                        ElseIf MySLControl.FontSize.Minimum > 0 AndAlso ResizeEventArgs.NewFontSize < MySLControl.FontSize.Minimum Then
                            MySize = MySLControl.FontSize.Minimum
                        Else
                            MySize = CSng(ResizeEventArgs.NewFontSize)
                        End If
                        ' Controls found with the FontData path get their size written back there;
                        ' others get a new Font with the same family and style.
                        If MySLControl.HasFontDataProperty Then
                            MySLControl.SizeInPointsProperty.SetValue(MySLControl.FontDataProperty, MySize)
                        Else
                            MySLControl.Control.Font = New Font(MySLControl.Control.Font.FontFamily, MySize, _
                            MySLControl.Control.Font.Style)
                        End If
                    End If

                    If MySLControl.ResizeImage AndAlso MySLControl.ImageProperty IsNot Nothing AndAlso
                        MySLControl.Image IsNot Nothing Then
                        ' Give the picturebox the new image to work with.
                        If ResizeEventArgs.NewImageSize.Width <> 0 AndAlso ResizeEventArgs.NewImageSize.Height <> 0 Then
                            ' A new bitmap of the clamped size is drawn from the full original
                            ' image, and a zero dimension skips the image update entirely.
                            Dim newImage As New Bitmap(ResizeEventArgs.NewImageSize.Width, ResizeEventArgs.NewImageSize.Height)
                            Dim g As Graphics = Graphics.FromImage(newImage)

                            g.DrawImage(MySLControl.Image, _
                                New Rectangle(Point.Empty, ResizeEventArgs.NewImageSize), _
                                    0, 0, _
                                        MySLControl.Image.Width, _
                                        MySLControl.Image.Height, _
                                        GraphicsUnit.Pixel)

                            Dim oldImage As Image = TryCast(MySLControl.ImageProperty.GetValue(MySLControl.Control), Image)
                            MySLControl.ImageProperty.SetValue(MySLControl.Control, newImage)
                            g.Dispose()
                            ' The previous image is disposed only if this resizer created it,
                            ' which ScaledImages tracks. The new bitmap is then registered so the
                            ' next resize can dispose it.
                            If oldImage IsNot Nothing AndAlso ScaledImages.Remove(oldImage) Then
                                oldImage.Dispose()
                            End If
                            ScaledImages.Add(newImage)
                        End If
                    End If

                    ' Transform the positions and sizes of the additional properties
                    For Each myPropertyItem As SLPropertyItem In MySLControl.Properties
                        If myPropertyItem.Property.Trim <> String.Empty Then
                            myPropertyItem.Resize(Me.XScale, Me.YScale, FontScale)
                        End If
                    Next
                End If

            End If
        End Sub

#End Region

    End Class

End Namespace

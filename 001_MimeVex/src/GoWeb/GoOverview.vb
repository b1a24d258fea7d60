Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.ComponentModel

Namespace GoWeb
''' <summary>
''' A <see cref="GoView"/> class that observes another <see cref="GoView"/>.
''' </summary>
''' <remarks>
'''   <para>In addition to showing the observed view, which may be drawing a different
'''   document, the GoOverview also contains a <see cref="GoOverviewRectangle"/>,
'''   a special object that indicates the area visible in the observed view.
'''   You can edit the OverviewRect to change the DocPosition and DocScale of the
'''   observed view.</para>
'''   <para>An application may have any number of GoOverview views.</para>
''' </remarks>
<Serializable(), ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.GoOverview.bmp")> _
Public Class GoOverview
    Inherits GoView


    '//////// Public Constructors ////////

#Region "PublicConstructors"
    ''' <summary>
    ''' Create a GoOverview.
    ''' </summary>
    Public Sub New()
        ' The zoom tool has to exist before Observed is set, because the Observed setter assigns
        ' its ZoomedView without a null check.
        myZoomTool = New GoToolZooming(Me)
        ' Replace the default tool, GoToolRubberBanding, with one that is
        ' bound to the ZoomTool of this GoOverview.  Has to be done before
        ' any events appear, such as BackgroundStart.
        ReplaceMouseTool(GetType(GoToolRubberBanding), myZoomTool)

        ' The overview only shows the observed document, so every editing action is turned off to
        ' keep it from changing that document.
        AllowCopy = False
        AllowDelete = False
        AllowInsert = False
        AllowLink = False
        AllowEdit = False
        AllowDragOut = False
        InitAllowDrop(False)

        DragsRealtime = True

        Me.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
        Me.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        Me.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.High
        Me.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.AssumeLinear
        Me.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighSpeed
        ' Keep this in step with DefaultValue(True) on the NoPost property, or the designer will
        ' treat the real default as a change.
        NoPost = True
        ' At 0.125 the overview draws the document at one eighth size; a document 1600 units wide
        ' takes 200 pixels.
        DocScale = 0.125F
    End Sub
#End Region


    '//////// Protected Constructors, Destructors, Initializers (and Serialization-related functions) ////////

#Region "ProtectedConstructors"

    ''' <summary>
    ''' This constructor is used when deserializing a GoOverview.
    ''' </summary>
    ''' <param name="info">This <see cref="SerializationInfo"/> is passed to the base
    '''    class so that its state can be restored.</param>
    ''' <param name="context">This <see cref="StreamingContext"/> is passed to the base
    '''   class so that its state can be restored.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        myObserved = DirectCast(info.GetValue("myObserved", GetType(GoView)), GoView)
        myObservedDocument = DirectCast(info.GetValue("myObservedDocument", GetType(GoDocument)), GoDocument)
        myOverviewRect = DirectCast(info.GetValue("myOverviewRect", GetType(GoOverviewRectangle)), GoOverviewRectangle)
        myZoomTool = DirectCast(info.GetValue("myZoomTool", GetType(GoToolZooming)), GoToolZooming)
        ' Listeners are attached only after all four fields are restored, since AddListeners reads
        ' myObserved and myObservedDocument.
        AddListeners()
    End Sub

#End Region


    '//////// Public 'Override' Methods ////////

#Region "PublicOverrides"

    ''' <summary>
    ''' A GoOverview has no grid.
    ''' </summary>
    Public Overrides Function CreateGrid() As GoGrid
        ' No grid is ever created, which matches GridStyle always being None.
        Return Nothing
    End Function

    Public Overrides Function CreateDataRenderer() As GoViewDataRenderer
        Return New GoOverviewDataRenderer(Me)
    End Function

    ''' <summary>
    ''' Removes event listeners for both the observed view and document.
    ''' </summary>
    ''' <remarks>
    ''' Be sure to call <c>MyBase.Dispose()</c> when deriving from this method.
    ''' </remarks>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ' Detaching from the observed view and document stops their events from reaching this
        ' overview after it is disposed.
        RemoveListeners()
    End Sub

    ' Serialization methods are specific to most members of a derived class
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("myObserved", myObserved)
        info.AddValue("myObservedDocument", myObservedDocument)
        info.AddValue("myOverviewRect", myOverviewRect)
        info.AddValue("myZoomTool", myZoomTool)
    End Sub

    ''' <summary>
    ''' Create the overview's objects initially from the document.
    ''' </summary>
    Public Overrides Sub InitializeLayersFromDocument()
        MyBase.InitializeLayersFromDocument()
        If Observed IsNot Nothing Then
            myOverviewRect = CreateOverviewRectangle(Observed)
            ' The rectangle starts out covering the area visible in the observed view.
            myOverviewRect.Bounds = Observed.DocExtent
            Layers.Default.Add(myOverviewRect)
            ' The selection handles let the rectangle be resized, which changes the observed
            ' view's DocScale.
            myOverviewRect.AddSelectionHandles(Selection, myOverviewRect)
        End If
    End Sub

    ''' <summary>
    ''' Load the view's description of the objects and state in the document necessary
    ''' for computing the updated view.
    ''' </summary>
    ''' <param name="saved">A <see cref="GoView"/> that is being used as the
    ''' basis for setting the state of this <see cref="GoView"/>.</param>
    Public Overrides Sub LoadView(ByVal saved As GoView)
        MyBase.LoadView(saved)
        ' Throws InvalidCastException if saved is not a GoOverview.
        Dim from As GoOverview = DirectCast(saved, GoOverview)
        If myObserved Is Nothing Then myObserved = from.myObserved
        myOverviewRect = from.myOverviewRect
        myZoomTool = from.myZoomTool
        myZoomTool.View = Me
        ' Look up the live view by the session view id of the observed view held now; if none is found, the
        ' held instance keeps serving as the zoomed view.
        Dim obs As GoView = FindGoView(myObserved.MakeSessionViewID())
        If obs IsNot Nothing Then
            myObserved = obs
            myObservedDocument = obs.Document
            myZoomTool.ZoomedView = obs
        Else
            myZoomTool.ZoomedView = myObserved
        End If
        AddListeners()
    End Sub

    ''' <summary>
    ''' Move the OverviewRect to be centered at this location.
    ''' </summary>
    Protected Overrides Sub OnBackgroundSingleClicked(ByVal evt As GoInputEventArgs)
        MyBase.OnBackgroundSingleClicked(evt)
        If OverviewRect IsNot Nothing Then
            Dim b As RectangleF = OverviewRect.Bounds
            ' Centre the rectangle on the click: a click at (400, 300) with a 200 x 100 rectangle
            ' asks for location (300, 250), which ComputeMove may still adjust.
            OverviewRect.Location = OverviewRect.ComputeMove(OverviewRect.Location, New PointF(evt.DocPoint.X - b.Width / 2.0F, evt.DocPoint.Y - b.Height / 2.0F))
        End If
    End Sub

    ''' <summary>
    ''' A request for either document or view objects searches the view layers only.
    ''' </summary>
    Public Overloads Overrides Function PickObject(ByVal doc As Boolean, ByVal view As Boolean, ByVal p As PointF, ByVal selectableOnly As Boolean) As GoObject
        ' don't search the document -- we only have the contents of the observed document, not our own
        Return MyBase.PickObject(False, doc Or view, p, selectableOnly)
    End Function

    ''' <summary>
    ''' Force an update for our observed view, and also update ourself.
    ''' </summary>
    Public Overrides Sub RaisePostBackEvent(ByVal evtargs As String)
        ' A disabled overview ignores the postback entirely, and the rectangle is not resynced.
        If Not Enabled Then Return
        MyBase.RaisePostBackEvent(evtargs)
        ' The base postback may scroll or zoom the observed view, so the rectangle is brought back
        ' in line after it.
        UpdateOverviewRect()
    End Sub

#End Region


    '//////// Private Methods ////////

#Region "PrivateMethods"

    ' Adds the required event listeners to our observed view and document.
    Private Sub AddListeners()
        ' All three handlers are created together, so testing one is enough; later calls reuse the
        ' same delegates so RemoveHandler can match them.
        If myDocChangedEventHandler Is Nothing Then
            myDocChangedEventHandler = AddressOf SafeOnDocumentChanged
            myViewResizedEventHandler = AddressOf ComponentResized
            myViewPropertyChangedEventHandler = AddressOf ViewChanged
        End If
        If myObservedDocument IsNot Nothing Then
            ' Callers must call RemoveListeners before binding again, as the Observed setter does,
            ' or the handler is attached twice.
            AddHandler myObservedDocument.Changed, myDocChangedEventHandler
        End If
        If myObserved IsNot Nothing Then
            AddHandler myObserved.PropertyChanged, myViewPropertyChangedEventHandler
        End If
    End Sub

    ' If our view is resized, we need to force an update.
    Friend Sub ComponentResized(ByVal sender As Object, ByVal e As EventArgs)
        UpdateOverviewRect()
    End Sub
#End Region


    '//////// Event Handlers ////////

#Region "EventHandlers"

    ' Removes the required event listeners.
    Private Sub RemoveListeners()
        If myObservedDocument IsNot Nothing Then
            RemoveHandler myObservedDocument.Changed, myDocChangedEventHandler
        End If
        If myObserved IsNot Nothing Then
            RemoveHandler myObserved.PropertyChanged, myViewPropertyChangedEventHandler
        End If
    End Sub

    ' Only change the OverviewRect if we are not initializing.
    Friend Sub UpdateOverviewRect()
        Dim rect As GoOverviewRectangle = OverviewRect
        ' No update is made while the rectangle reports Initializing.
        If rect IsNot Nothing AndAlso Not rect.Initializing Then
            rect.UpdateRectFromView()
        End If
    End Sub

    ' This event handler is called whenever the we detect a change
    ' in our observed view.  We need to update our OverviewRect and perhaps
    ' also our document.
    Friend Sub ViewChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Only these two properties change the visible area; any other property except Document is
        ' ignored.
        If e.PropertyName = "DocPosition" OrElse e.PropertyName = "DocScale" Then
            ' update our selection handles
            UpdateOverviewRect()
        ElseIf e.PropertyName = "Document" AndAlso TypeOf sender Is GoView Then
            ' update the document we _observe_
            If myObservedDocument IsNot Nothing Then RemoveHandler myObservedDocument.Changed, myDocChangedEventHandler
            ' Move the change handler from the old document to the new one, so that edits to the
            ' old document no longer reach this overview.
            myObservedDocument = DirectCast(sender, GoView).Document
            If myObservedDocument IsNot Nothing Then
                AddHandler myObservedDocument.Changed, myDocChangedEventHandler
            End If
            ' Rebuild the layers for the new document first, then size the rectangle against the
            ' observed view.
            InitializeLayersFromDocument()
            UpdateOverviewRect()
        End If
    End Sub

#End Region


    ' Methods and Properties


    ''' <summary>
    ''' Get or set the document for this View's observed view, otherwise the
    ''' overview view's document.
    ''' </summary>
    ''' <value>A <see cref="GoDocument"/>.</value>
    ''' <remarks>
    ''' The setter should not be called if the observed view is also observing
    ''' this overview view, which would lead to an infinite regress, because
    ''' setting the document on one would set the document on the other and then
    ''' the other would set the document on the first.
    ''' </remarks>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Overrides Property Document() As GoDocument
        Get
            ' Always reassign the observed document, in case the observed view's document
            ' has changed since we last called the Set property accessor.
            If Observed IsNot Nothing Then
                ' Every read refreshes the cached document, so it keeps up with the observed view
                ' even without a Document change event.
                myObservedDocument = Observed.Document
            End If
            If myObservedDocument IsNot Nothing Then
                Return myObservedDocument
            Else
                Return MyBase.Document
            End If
        End Get
        Set(ByVal value As GoDocument)
            ' Only the base document is set; the getter returns it only while there is no observed
            ' document.
            MyBase.Document = value
        End Set
    End Property

    ''' <summary>
    ''' A <see cref="GoOverview"/> does not allow for a grid.
    ''' </summary>
    ''' <value>This value can only be <see cref="GoViewGridStyle.None"/>.</value>
    ''' <exception cref="InvalidOperationException">Thrown whenever the value is set.</exception>
    Public Overrides Property GridStyle() As GoViewGridStyle
        Get
            Return GoViewGridStyle.None
        End Get
        Set(ByVal value As GoViewGridStyle)
            ' Any set throws, even a set to None.
            Throw New InvalidOperationException("GoOverview does not support GoView.Grid")
        End Set
    End Property

    ''' <summary>
    ''' overriden to be true by default
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Opposite of fullpage postback</returns>
    <CategoryAttribute("Behavior"), DescriptionAttribute("Whether a click or drag just reloads the image or causes a whole page postback"), DefaultValueAttribute(True)> Public Overrides Property NoPost() As Boolean
        Get
            Return MyBase.NoPost
        End Get
        Set(ByVal value As Boolean)
            MyBase.NoPost = value
        End Set
    End Property

    ''' <summary>
    ''' The view that must be observed.
    ''' </summary>
    ''' <value>A <see cref="GoView"/> other than this one that this View is to observe.</value>
    ''' <returns>The View being observed.</returns>
    ''' <remarks>
    ''' <para>This defaults to null.</para>
    ''' <para>If the setter changes this property, the listeners on the old observed view
    ''' and its document are removed and listeners on the new ones are added, and
    ''' <see cref="InitializeLayersFromDocument"/> is called.  Values that are this
    ''' view or another <see cref="GoOverview"/> are ignored.</para>
    '''   <example>Here is example code:
    '''   <code>
    '''     Dim overview As New GoOverview
    '''     overview.Observed = view
    ''' </code>
    ''' </example>
    ''' </remarks>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Overridable Property Observed() As GoView
        Get
            Return myObserved
        End Get
        Set(ByVal value As GoView)
            ' The value is ignored if it is this view, any GoOverview, or the current value.
            ' Nothing is accepted and clears the binding.
            If value IsNot Me AndAlso Not TypeOf value Is GoOverview AndAlso myObserved IsNot value Then
                RemoveListeners()

                myObserved = value

                If myObserved IsNot Nothing Then
                    myZoomTool.ZoomedView = myObserved
                    myObservedDocument = myObserved.Document
                    AddListeners()
                Else
                    ' With nothing observed, the zoom tool works on this view and the rectangle is
                    ' dropped, so OverviewRect returns Nothing and the click and update code skips
                    ' it.
                    myZoomTool.ZoomedView = Me
                    myObservedDocument = Nothing
                    myOverviewRect = Nothing
                End If

                ' The layers are rebuilt and redrawn before the event is raised, so listeners see
                ' the new state.
                InitializeLayersFromDocument()
                UpdateView()

                RaisePropertyChangedEvent("Observed")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A rectangle whose bounds indicate the portion of the observed view
    ''' that is currently visible.  Changing the Location and Size of this
    ''' rectangle will change the <see cref="GoView.DocPosition"/> and
    ''' <see cref="GoView.DocScale"/> of the observed view.
    ''' </summary>
    ''' <value>The <see cref="GoOverviewRectangle"/> that you can modify in order to
    ''' change the observed view.</value>
    ''' <remarks>
    ''' You can replace this object with your own rectangle by overriding
    ''' the <see cref="CreateOverviewRectangle"/> function.
    ''' </remarks>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property OverviewRect() As GoOverviewRectangle
        Get
            Return myOverviewRect
        End Get
    End Property


    Public Overridable Function CreateOverviewRectangle(ByVal observedView As GoView) As GoOverviewRectangle
        Return New GoOverviewRectangle()
    End Function



    ''' <summary>
    ''' Overridden to have the observed view's ShowsNegativeCoordinates mirror that of
    ''' the observed view if it is not null. Otherwise the value is false.
    ''' </summary>
    ''' <value>Show negative coordinates?</value>
    Public Overrides Property ShowsNegativeCoordinates() As Boolean
        Get
            ' The getter never reads the base value; it is false when there is no observed view.
            Return Observed IsNot Nothing AndAlso Observed.ShowsNegativeCoordinates
        End Get
        Set(ByVal value As Boolean)
            MyBase.ShowsNegativeCoordinates = value
        End Set
    End Property

    '//////// Private Members ////////

    Private myObserved As GoView
    Private myObservedDocument As GoDocument
    Private myOverviewRect As GoOverviewRectangle
    Private myZoomTool As GoToolZooming
    ''' <summary>
    ''' These handlers are not serialized, so they are Nothing after deserialization; AddListeners
    ''' recreates them the first time it runs.
    ''' </summary>
    <NonSerialized()> Private myDocChangedEventHandler As GoChangedEventHandler
    <NonSerialized()> Private myViewPropertyChangedEventHandler As System.ComponentModel.PropertyChangedEventHandler
    <NonSerialized()> Private myViewResizedEventHandler As System.EventHandler

End Class

End Namespace

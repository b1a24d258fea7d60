Option Strict Off

Imports System.ComponentModel
Imports System.Drawing
Imports System.Web.UI
Imports System.Runtime.Serialization

Namespace GoWeb

    <Serializable()> _
    <ToolboxBitmap(GetType(MimeVex.Web.UI.WebControl), "Ico.GoView.bmp")> _
    <Obsolete("use MimeVex.GoWeb2.GoView[MimeVex.Extensions.GoWeb.dll] instead ")> _
    Partial Public Class GoView
        Inherits System.Web.UI.WebControls.WebControl
        Implements IPostBackEventHandler
        Implements ISerializable
        Implements IGoLayerCollectionContainer
        Implements IGoLayerAbilities

#Region " Member variables "


        ''' <summary>
        ''' Alternate text held as a plain string; it is Nothing until assigned, so code that reads
        ''' it must allow for that.
        ''' </summary>
        Private myAlt As String
        ''' <summary>
        ''' The NonSerialized mark keeps this image out of field-based serialization, so a view
        ''' rebuilt that way starts with Nothing here.
        ''' </summary>
        <NonSerialized()> _
        Private myBackgroundImage As Image
        ''' <summary>
        ''' A single layer kept in its own field, apart from the collection in myLayers.
        ''' </summary>
        Private myBackgroundLayer As GoLayer
        ''' <summary>
        ''' Renderer held per instance, so each view has its own, unlike the Shared script and style
        ''' values.
        ''' </summary>
        Private myDataRenderer As GoViewDataRenderer
        ''' <summary>
        ''' The document this view shows; the constructor that takes a GoDocument hands it to
        ''' InitView, while the parameterless one hands over Nothing.
        ''' </summary>
        Private myDocument As GoDocument
        ''' <summary>
        ''' Shared, so one value serves every GoView in the application domain, across all pages and
        ''' concurrent requests. Setting it through one view changes it for all views.
        ''' </summary>
        Private Shared myGoWebCss As String
        ''' <summary>
        ''' Shared in the same way as myGoWebCss, so there is one value for the whole application
        ''' domain; a change made through any view affects every view, and concurrent requests reach
        ''' the same plain field.
        ''' </summary>
        Private Shared myGoWebJs As String
        ''' <summary>
        ''' Per-view collection of layers, not Shared, so different views can hold different layers.
        ''' </summary>
        Private myLayers As GoLayerCollection
        ''' <summary>
        ''' PointF is a value type, so this holds (0, 0) until assigned; any comparison against it
        ''' sees that origin before a center has been stored.
        ''' </summary>
        Private myPreviousCenter As PointF
        ''' <summary>
        ''' Per-view selection; the selection events below report additions to and removals from
        ''' what this view selects.
        ''' </summary>
        Private mySelection As GoSelection
        ''' <summary>
        ''' A jagged array of PointF arrays, kept out of field-based serialization like
        ''' myBackgroundImage; it is Nothing until assigned, so the outer array and each inner array
        ''' must exist before use.
        ''' </summary>
        <NonSerialized()> _
        Private myTempArrays As PointF()()

#End Region

#Region " Events "

        ''' <summary>
        ''' Description and Category are metadata read by the designer's event and property grids.
        ''' They have no effect at run time.
        ''' </summary>
        <Description("The user performed a context click on the background, not over any document object (a GoInputEventHandler)")> _
        <Category("GoView")> _
        Public Event BackgroundContextClicked As GoInputEventHandler

        ''' <summary>
        ''' Declaring an event this way makes Visual Basic generate a hidden delegate field, here
        ''' BackgroundDoubleClickedEvent, which RaiseEvent invokes; with no handlers attached,
        ''' RaiseEvent does nothing.
        ''' </summary>
        <Description("The user performed a double click on the background, not over any document object (a GoInputEventHandler)")> _
        <Category("GoView")> _
        Public Event BackgroundDoubleClicked As GoInputEventHandler

        <Category("GoView")> _
        <Description("The user dropped the view's selection onto the background of the view (a GoInputEventHandler)")> _
        Public Event BackgroundSelectionDropped As GoInputEventHandler

        ''' <summary>
        ''' The Reject events fire while the selection is still being dragged, before any drop, so a
        ''' handler can refuse the drop through its event arguments ahead of the matching Dropped
        ''' event.
        ''' </summary>
        <Description("The view's Selection has been dragged over the background (a GoInputEventHandler); to reject a drop, set .InputState to Cancel")> _
        <Category("GoView")> _
        Public Event BackgroundSelectionDropReject As GoInputEventHandler

        <Category("GoView")> _
        <Description("The user performed a single click on the background, not over any document object (a GoInputEventHandler)")> _
        Public Event BackgroundSingleClicked As GoInputEventHandler

        <Description("The user copied something into the clipboard from this view's document")> _
        <Category("GoView")> _
        Public Event ClipboardCopied As EventHandler

        <Description("The user has pasted a copy of the clipboard into this view's document")> _
        <Category("GoView")> _
        Public Event ClipboardPasted As EventHandler

        <Description("A GoDocument.Changed event occurred (a GoChangedEventHandler)")> _
        <Category("GoView")> _
        Public Event DocumentChanged As GoChangedEventHandler

        <Description("The user drew a new link (a GoSelectionEventHandler)")> _
        <Category("GoView")> _
        Public Event LinkCreated As GoSelectionEventHandler

        <Category("GoView")> _
        <Description("The user reconnected an existing link (a GoSelectionEventHandler)")> _
        Public Event LinkRelinked As GoSelectionEventHandler

        <Description("A document object was context clicked by the user (a GoObjectEventHandler)")> _
        <Category("GoView")> _
        Public Event ObjectContextClicked As GoObjectEventHandler

        <Category("GoView")> _
        <Description("A document object was double clicked by the user (a GoObjectEventHandler)")> _
        Public Event ObjectDoubleClicked As GoObjectEventHandler

        <Category("GoView")> _
        <Description("The mouse entered and/or left a document object during a drag (a GoObjectEnterLeaveEventHandler)")> _
        Public Event ObjectEnterLeave As GoObjectEnterLeaveEventHandler

        <Category("GoView")> _
        <Description("An object got added to this view's selection (a GoSelectionEventHandler)")> _
        Public Event ObjectGotSelection As GoSelectionEventHandler

        <Description("An object was removed from this view's selection (a GoSelectionEventHandler)")> _
        <Category("GoView")> _
        Public Event ObjectLostSelection As GoSelectionEventHandler

        <Description("The user finished resizing an object (a GoSelectionEventHandler)")> _
        <Category("GoView")> _
        Public Event ObjectResized As GoSelectionEventHandler

        <Description("The user dropped the view's Selection onto a document object (a GoObjectEventHandler)")> _
        <Category("GoView")> _
        Public Event ObjectSelectionDropped As GoObjectEventHandler

        <Description("The view's Selection has been dragged over a document object (a GoObjectEventHandler); to reject a drop, set .InputState to Cancel")> _
        <Category("GoView")> _
        Public Event ObjectSelectionDropReject As GoObjectEventHandler

        <Category("GoView")> _
        <Description("A document object was single clicked by the user (a GoObjectEventHandler)")> _
        Public Event ObjectSingleClicked As GoObjectEventHandler

        ''' <summary>
        ''' Uses the System.ComponentModel delegate, whose arguments carry the name of the property
        ''' that changed.
        ''' </summary>
        <Description("A property value has been changed (a PropertyChangedEventHandler)")> _
        <Category("GoView")> _
        Public Event PropertyChanged As PropertyChangedEventHandler

        <Category("GoView")> _
        <Description("The user has copied the selection.")> _
        Public Event SelectionCopied As EventHandler

        <Description("The user has deleted the selected objects.")> _
        <Category("GoView")> _
        Public Event SelectionDeleted As EventHandler

        ''' <summary>
        ''' CancelEventArgs carries a Cancel flag, which a handler sets to True to ask the raising
        ''' code not to go ahead with the deletion.
        ''' </summary>
        <Category("GoView")> _
        <Description("Raised before the user has deleted the selected objects (a CancelEventHandler)")> _
        Public Event SelectionDeleting As CancelEventHandler

        <Category("GoView")> _
        <Description("Raised after a number of objects are selected or de-selected.")> _
        Public Event SelectionFinished As EventHandler

        <Category("GoView")> _
        <Description("The user has finished moving the selection.")> _
        Public Event SelectionMoved As EventHandler

        ''' <summary>
        ''' SelectionStarting and SelectionFinished bracket a batch of select or deselect
        ''' operations, so a handler can defer its work until the batch ends rather than react to
        ''' each ObjectGotSelection or ObjectLostSelection.
        ''' </summary>
        <Description("Raised before a number of objects are selected or de-selected.")> _
        <Category("GoView")> _
        Public Event SelectionStarting As EventHandler

        <Category("GoView")> _
        <Description("Raised when this view is being loaded in a Page for the first time in a user's session.")> _
        Public Event SessionStarted As EventHandler

        ''' <summary>
        ''' A handler here is the last point at which the view's state can change before it renders.
        ''' </summary>
        <Description("Raised when this view has handled its input events and is ready to be rendered.")> _
        <Category("GoView")> _
        Public Event Updated As EventHandler

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Controls declared in page markup are created through this parameterless constructor, so
        ''' it must stay public and take no arguments. Both constructors go through init so that
        ''' setup lives in one place.
        ''' </summary>
        Public Sub New()
            ' Passes Nothing for the document; what the view uses when no document is given is
            ' decided inside InitView.
            InitView(Nothing)
        End Sub

        Public Sub New(ByVal doc As GoDocument)
            ' The caller's document goes straight to InitView; a Nothing argument takes the same
            ' path as the parameterless constructor.
            InitView(doc)
        End Sub

#End Region

    End Class
End Namespace

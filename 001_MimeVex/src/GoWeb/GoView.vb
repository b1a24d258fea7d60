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

        Private myBorderSize As Size = New Size(10, 10)
        Private myScrollMarginBackgroundColor As Color = Color.LightGray
        Private myScrollMarginForegroundColor As Color = Color.Black
        Private myShowsVerticalScrollButtons As Boolean = True
        Private myShowsHorizontalScrollButtons As Boolean = True
        ''' <summary>
        ''' If this text goes through String.Format, any literal braces other than the {0}
        ''' placeholder would have to be doubled.
        ''' </summary>
        Private myScrollMarginToolTip As String = "Click to Scroll {0}; Shift-Click to Scroll by a Page"
        Private myScriptFile As String = ""
        Private myCssFile As String = ""
        Private myImagePage As String = "GoWebImage.aspx"
        Private myImageFormat As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Png
        Private mySessionViewID As String = ""
        Private myMaximumSelectionCount As Integer = 999999
        Private mySelectInRectangleStyle As GoPickInRectangleStyle = GoPickInRectangleStyle.SelectableOnlyContained
        Private myPrimarySelectionColor As Color = Color.Chartreuse
        Private mySecondarySelectionColor As Color = Color.Cyan
        Private myNoFocusSelectionColor As Color = Color.LightGray
        Private myResizeHandleSize As SizeF = New SizeF(6.0F, 6.0F)
        Private myResizeHandlePenWidth As Single = 1.0F
        Private myBoundingHandlePenWidth As Single = 2.0F
        Private myDisableKeys As GoViewDisableKeys = GoViewDisableKeys.ArrowMove
        Private myArrowMoveSmall As Single = 1.0F
        Private myArrowMoveLarge As Single = 10.0F
        Private myScrollSmallChange As Size = New Size(16, 16)
        Private myAutoPanRegion As Size = New Size(16, 16)
        Private myShowsNegativeCoordinates As Boolean = True
        Private myHorizScale As Single = 1.0F
        Private myVertScale As Single = 1.0F
        Private myViewSize As Size = New Size(-1, -1)
        Private myDisplayRectangle As Rectangle = New Rectangle(1, 1, -999999, -999999)
        ''' <summary>
        ''' NonSerialized only affects field-by-field serialization. Because the class also
        ''' implements ISerializable, a formatter stores whatever GetObjectData writes.
        ''' </summary>
        <NonSerialized()> _
        Private myHorizWorld As Single = 1.0F
        <NonSerialized()> _
        Private myVertWorld As Single = 1.0F
        Private mySmoothingMode As System.Drawing.Drawing2D.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        Private myTextRenderingHint As System.Drawing.Text.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        Private myInterpolationMode As System.Drawing.Drawing2D.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        Private myCompositingQuality As System.Drawing.Drawing2D.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.AssumeLinear
        Private myPixelOffsetMode As System.Drawing.Drawing2D.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
        Private myAllowSelect As Boolean = True
        Private myAllowMove As Boolean = True
        Private myAllowCopy As Boolean = True
        Private myAllowResize As Boolean = True
        Private myAllowReshape As Boolean = True
        Private myAllowDelete As Boolean = True
        Private myAllowInsert As Boolean = True
        Private myAllowLink As Boolean = True
        Private myAllowEdit As Boolean = True
        Private myAllowMouse As Boolean = True
        Private myAllowKey As Boolean = True
        <NonSerialized()> _
        Private myUpdateHandles As ArrayList = New ArrayList()
        Private myFirstInput As GoInputEventArgs = New GoInputEventArgs()
        Private myLastInput As GoInputEventArgs = New GoInputEventArgs()
        Private myDragRoutesRealtime As Boolean = True
        Private myPortGravity As Single = 100.0F
        ''' <summary>
        ''' This initializer runs once per instance, so each GoView builds its own GoLink prototype.
        ''' Changing it on one view leaves other views' prototypes alone.
        ''' </summary>
        Private myNewLinkPrototype As GoObject = New GoLink()
        Private mySheetRoom As Size = New Size(10, 10)
        Private myShadowOffset As SizeF = New SizeF(5.0F, 5.0F)
        ''' <summary>
        ''' An alpha of 127 out of 255 makes the shadow about 50% opaque, so whatever lies under it
        ''' stays partly visible.
        ''' </summary>
        Private myShadowColor As Color = Color.FromArgb(127, Color.Gray)
        Private myPaintNothingScale As Single = 0.13F
        Private myPaintGreekScale As Single = 0.24F

        Private myAlt As String
        <NonSerialized()> _
        Private myBackgroundBrush As SolidBrush
        Private myBackgroundGrid As GoGrid
        <NonSerialized()> _
        Private myBackgroundImage As Image
        Private myBackgroundLayer As GoLayer
        <NonSerialized()> _
        Friend myBuffer As Bitmap
        Private myDataRenderer As GoViewDataRenderer
        Private myDefaultTool As IGoTool
        <NonSerialized()> _
        Private myDocChangedEventHandler As GoChangedEventHandler
        Private myDocument As GoDocument
        ''' <summary>
        ''' Shared, so one value serves every GoView in the application domain, across all pages and
        ''' concurrent requests. Setting it through one view changes it for all views.
        ''' </summary>
        Private Shared myGoWebCss As String
        Private Shared myGoWebJs As String
        Private myHidesSelection As Boolean
        Private myLayers As GoLayerCollection
        Private myMouseDownTools As ArrayList
        Private myMouseMoveTools As ArrayList
        Private myMouseUpTools As ArrayList
        Private myNoPost As Boolean
        Private myPreviousCenter As PointF
        Private myRenderCount As Integer
        Private mySafeID As String
        Private mySelection As GoSelection
        ''' <summary>
        ''' Pen and SolidBrush are not serializable types, so they cannot be written out with the
        ''' rest of the view state.
        ''' </summary>
        <NonSerialized()> _
        Private myShadowBrush As SolidBrush
        <NonSerialized()> _
        Private myShadowPen As Pen
        Private mySheetStyle As GoViewSheetStyle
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

        <Description("The user performed a double click on the background, not over any document object (a GoInputEventHandler)")> _
        <Category("GoView")> _
        Public Event BackgroundDoubleClicked As GoInputEventHandler

        <Category("GoView")> _
        <Description("The user dropped the view's selection onto the background of the view (a GoInputEventHandler)")> _
        Public Event BackgroundSelectionDropped As GoInputEventHandler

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

        <Description("A property value has been changed (a PropertyChangedEventHandler)")> _
        <Category("GoView")> _
        Public Event PropertyChanged As PropertyChangedEventHandler

        <Category("GoView")> _
        <Description("The user has copied the selection.")> _
        Public Event SelectionCopied As EventHandler

        <Description("The user has deleted the selected objects.")> _
        <Category("GoView")> _
        Public Event SelectionDeleted As EventHandler

        <Category("GoView")> _
        <Description("Raised before the user has deleted the selected objects (a CancelEventHandler)")> _
        Public Event SelectionDeleting As CancelEventHandler

        <Category("GoView")> _
        <Description("Raised after a number of objects are selected or de-selected.")> _
        Public Event SelectionFinished As EventHandler

        <Category("GoView")> _
        <Description("The user has finished moving the selection.")> _
        Public Event SelectionMoved As EventHandler

        <Description("Raised before a number of objects are selected or de-selected.")> _
        <Category("GoView")> _
        Public Event SelectionStarting As EventHandler

        <Category("GoView")> _
        <Description("Raised when this view is being loaded in a Page for the first time in a user's session.")> _
        Public Event SessionStarted As EventHandler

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
            init(Nothing)
        End Sub

        Public Sub New(ByVal doc As GoDocument)
            init(doc)
        End Sub

#End Region

    End Class
End Namespace

Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Security


Namespace Web.UI.Barcodes

    <CLSCompliant(False), ToolboxBitmap(GetType(System.Web.UI.WebControls.WebControl), "Ico.Barcode.bmp")> _
    Public Class Barcode
        Inherits Component


#Region " Constants "


        Private Const _xorFilter As Int32 = 19800618


#End Region ' Constants


#Region " Public Methods "


        ''' <summary>
        ''' Creates a new Barcode object.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub New()
            ' CODE39 is the default type, matching the DefaultValue on the BarcodeType property.
            Me.New(BarcodeType.CODE39)
        End Sub 'New


        ''' <summary>
        ''' Creates a new Barcode object given a barcode type.
        ''' </summary>
        ''' <param name="type">
        ''' A <see cref="BarcodeType"></see> value indicating the barcode type.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        Public Sub New(ByVal type As BarcodeType)
            ' The user-data flags start False so that ChangeBarcodeType loads the type's default
            ' data and default add-on data.
            Me._type = type
            Me._trialExpired = False
            Me._bDataInvalid = False
            Me._bAddOnDataInvalid = False
            Me._dataFromUser = False
            Me._addOnDataFromUser = False
            ' Clears the hidden backing field of the BarcodeChanged event, so no handler is
            ' attached during construction.
            Me.BarcodeChangedEvent = Nothing
            ' initialize properties
            Me.ResetProperties()
            ' The collections receive this instance. They are read-only fields, created once and
            ' kept across type changes.
            Me.ClearAreas = New ClearAreaCollection(Me)
            Me.BarTypeWidths = New StripeTypeWidthCollection(Me, True)
            Me.SpaceTypeWidths = New StripeTypeWidthCollection(Me, False)
            ' noCheck = True forces the symbol to be built even though _type already equals type.
            Me.ChangeBarcodeType(type, True)
        End Sub 'New


        ''' <summary>
        ''' Creates a new Barcode object and adds it to a container.
        ''' </summary>
        ''' <param name="container">
        ''' A <see cref="IContainer"></see> to be associated with a Barcode object.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        Public Sub New(ByVal container As IContainer)
            Me.New(BarcodeType.CODE39)
            ' The component is added to the container only after it is fully built. A Nothing
            ' container throws NullReferenceException.
            container.Add(Me)
        End Sub 'New


#Region " Barcode type/symbology "


        ''' <summary>
        ''' Changes the barcode type.
        ''' </summary>
        ''' <param name="type">
        ''' A <see cref="BarcodeType"></see> value indicating the barcode type.
        ''' </param>
        ''' <param name="noCheck">
        ''' Specifies whether to update the barcode type only if it is different.
        ''' </param>
        Private Sub ChangeBarcodeType(ByVal type As BarcodeType, ByVal noCheck As Boolean)
            ' do we need to update the barcode type?
            If noCheck OrElse Me._type <> type Then
                Dim i As Integer = 0
                ' Linear search of the shared type table. A BarcodeType can be used only if it
                ' appears in the table.
                While i < _barcodeTypeObjects.Length AndAlso type <> _barcodeTypeObjects(i).BarcodeType
                    i += 1
                End While
                ' A value missing from the table throws before _type or _symbol change, so the
                ' previous type stays in effect.
                If i >= _barcodeTypeObjects.Length Then
                    Throw New ArgumentException("Barcode type is not supported.")
                End If
                Me._type = type
                ' The spec class is created through its public parameterless constructor and
                ' wrapped in a new symbol. The old symbol and its text are discarded.
                Me._symbol = New BarcodeSymbol(CType(Activator.CreateInstance(_barcodeTypeObjects(i).GetSpecClass()), BarcodeSpec))
                ' if user previously set data, re-use it with the new barcode type
                Dim validData As Boolean
                ' Data the user set is validated again against the new type, which can turn
                ' DataInvalid on or off. Otherwise the new type's default data is loaded and
                ' counts as valid.
                If Me._dataFromUser Then
                    validData = Me.SetData(Me._acOrigData)
                Else
                    Me.UseDefaultData()
                End If
                ' if user previously set add-on data, re-use it with the new barcode type
                If Me._addOnDataFromUser Then
                    ' Add-on data follows the same rule. User add-on data set while the type had
                    ' no add-on is kept, so it applies once the type changes to one with an
                    ' add-on.
                    validData = Me.SetAddOnData(Me._acOrigAddOnData)
                Else
                    Me.UseDefaultAddOnData()
                End If
            End If
        End Sub 'ChangeBarcodeType


#End Region ' Barcode type/symbology


#Region " Cleanup "


        ''' <summary>
        ''' Cleans up the underlying license object.
        ''' </summary>
        ''' <param name="disposing">
        ''' Specifies whether to dispose managed and unmanaged resources,
        ''' or just unmanaged resources.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The license is released only on an explicit Dispose. The field is then cleared, so a
            ' second call skips it.
            If disposing AndAlso Me._license IsNot Nothing Then
                DirectCast(Me._license, IDisposable).Dispose()
                Me._license = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub 'Dispose


        ''' <summary>
        ''' Destructor.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Protected Overrides Sub Finalize()
            MyBase.Dispose()
        End Sub 'Finalize


#End Region ' Cleanup


#Region " Draw Methods "


        ''' <summary>
        ''' Draws a barcode to a Graphics object.
        ''' </summary>
        ''' <param name="g">
        ''' A <see cref="Graphics"></see> object specifying the destination drawing surface.
        ''' </param>
        ''' <param name="rect">
        ''' Specifies the rectangle in which to draw the barcode.</param>
        ''' <param name="extraFlags">
        ''' Specifies a <see cref="BarcodeDrawFlags"></see> combination.
        ''' </param>
        ''' <param name="textOnlyString">
        ''' Specifies the message to draw in lieu of the barcode, or Nothing to use 
        ''' the default invalid data text.
        ''' </param>
        <Description("Draws the barcode to a Graphics object.")> _
        Public Sub Draw(ByVal g As Graphics, ByVal rect As RectangleF, ByVal extraFlags As BarcodeDrawFlags, ByVal textOnlyString As String)
            ' draw using the current property settings
            Me.Draw(g, rect, GraphicsUnit.World, 1.0F, Me._orientation, Me._font, Me._clrFore, Me._clrBack, _
                Me.DrawFlagsFromProperties Or (extraFlags And Not Me.PropertyDrawFlagsMask), textOnlyString)
        End Sub 'Draw


        ''' <summary>
        ''' Draws a barcode to a Graphics object.
        ''' </summary>
        ''' <param name="g">
        ''' A <see cref="Graphics"></see> object specifying the destination drawing surface.
        ''' </param>
        ''' <param name="rect">
        ''' Specifies the rectangle in which to draw the barcode.</param>
        ''' <param name="unit">
        ''' A <see cref="GraphicsUnit"></see> value specifying the measurement unit 
        ''' to be used for the rectangle.
        ''' </param>
        ''' <param name="scale">
        ''' A <see cref="System.Single"></see> value specifying the scale to be used 
        ''' for the rectangle.
        ''' </param>
        ''' <param name="extraFlags">
        ''' Specifies a <see cref="BarcodeDrawFlags"></see> combination.
        ''' </param>
        ''' <param name="textOnlyString">
        ''' Specifies the message to draw in lieu of the barcode, or Nothing to use 
        ''' the default invalid data text.
        ''' </param>
        <Description("Draws the barcode to a Graphics object.")> _
        Public Sub Draw(ByVal g As Graphics, ByVal rect As RectangleF, ByVal unit As GraphicsUnit, ByVal scale As Single, ByVal extraFlags As BarcodeDrawFlags, ByVal textOnlyString As String)
            ' draw using the current property settings
            Me.Draw(g, rect, unit, scale, Me._orientation, Me._font, Me._clrFore, Me._clrBack, _
                Me.DrawFlagsFromProperties Or (extraFlags And Not Me.PropertyDrawFlagsMask), textOnlyString)
        End Sub 'Draw


        ''' <summary>
        ''' Draws a barcode to a Graphics object.
        ''' </summary>
        ''' <param name="g">
        ''' A <see cref="Graphics"></see> object specifying the destination drawing surface.
        ''' </param>
        ''' <param name="rect">
        ''' Specifies the rectangle in which to draw the barcode.</param>
        ''' <param name="unit">
        ''' A <see cref="GraphicsUnit"></see> value specifying the measurement unit 
        ''' to be used for the rectangle.
        ''' </param>
        ''' <param name="scale">
        ''' A <see cref="System.Single"></see> value specifying the scale to be used 
        ''' for the rectangle.
        ''' </param>
        ''' <param name="orientation">
        ''' A <see cref="BarcodeOrientation"></see> value specifying the orientation 
        ''' of the barcode image.
        ''' </param>
        ''' <param name="font">
        ''' A <see cref="Font"></see> object specifying the font to be used
        ''' to draw the barcode caption.
        ''' </param>
        ''' <param name="clrFore">
        ''' A <see cref="Color"></see> value specifying the color of the barcode 
        ''' bars/spaces and caption.
        ''' </param>
        ''' <param name="clrBack">
        ''' A <see cref="Color"></see> value specifying the background color.
        ''' </param>
        ''' <param name="flags">
        ''' A <see cref="BarcodeDrawFlags"></see> value combination controlling 
        ''' the drawing operation.
        ''' </param>
        ''' <param name="textOnlyString">
        ''' Specifies the message to draw in lieu of the barcode, or Nothing to use 
        ''' the default invalid data text.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        <Description("Draws the barcode to a Graphics object.")> _
        Public Sub Draw(ByVal g As Graphics, ByVal rect As RectangleF, _
            ByVal unit As GraphicsUnit, ByVal scale As Single, _
            ByVal orientation As BarcodeOrientation, _
            ByVal font As Font, ByVal clrFore As Color, ByVal clrBack As Color, _
            ByVal flags As BarcodeDrawFlags, ByVal textOnlyString As String)

            ' save g state. this is done to preserve the original scale, size mode,
            ' transform matrix and clip region
            Dim st As GraphicsState = Nothing
            ' g.Save captures the page unit, page scale, transform and clip, so the changes below
            ' are undone on return. With NoRestoreGraphicsState they stay on g, including the
            ' rotation.
            If (flags And BarcodeDrawFlags.NoRestoreGraphicsState) = 0 Then
                st = g.Save()
            End If
            ' special processing for invalid data text
            If (textOnlyString Is Nothing) Then
                ' A Nothing argument falls back to the invalid-data message. That message is
                ' itself Nothing unless the data is invalid and InvalidDataAction is
                ' DisplayInvalid.
                textOnlyString = Me.GetProblemText()
            End If
            If Not textOnlyString Is Nothing Then
                ' Any string that is not Nothing switches to text-only drawing, including an empty
                ' one.
                flags = flags Or BarcodeDrawFlags.DrawTextOnly
            End If

            ' saveDrawingWidth keeps rect.Width because drawingWidth may be overwritten before the
            ' value is needed for the swap.
            Dim drawingWidth, drawingHeight As Single, saveDrawingWidth As Single
            ' get the drawing width (the width of the stuff drawn into the target rectangle) and the drawing height
            saveDrawingWidth = rect.Width : drawingHeight = rect.Height
            drawingWidth = saveDrawingWidth
            ' module width (the total module count making up the barcode and 
            ' forcing the barcode width to be a multiple thereof
            If (flags And BarcodeDrawFlags.WidthPerModule) <> 0 Then
                ' here, the "width per module" flag is on, meaning the user is indicating 
                ' how wide each module should in the passed rectangle, not how wide the enitire
                ' barcode including the whitespace on the left and the right is
                Dim modNum As Integer = Me.ModuleCount
                ' With WidthPerModule, the side the barcode runs along gives the width of one
                ' module and is multiplied by the module count. Example: a width of 2 with 95
                ' modules gives a drawing width of 190.
                Select Case orientation
                    Case BarcodeOrientation.LeftFacing, _
                        BarcodeOrientation.RightFacing
                        ' now the drawing width becomes the drawing height and then the 
                        ' drawing height becomes the drawing width. this is because now the 
                        ' width of interest is actually the height of the barcode as it is 
                        ' rotated 90 degrees from the original orientation 0
                        drawingWidth = drawingHeight * modNum 'width per module * module num
                        drawingHeight = saveDrawingWidth
                    Case Else
                        drawingWidth *= modNum
                End Select
            Else
                ' for the rotated orientations, the drawing width and height swap places
                Select Case orientation
                    Case BarcodeOrientation.LeftFacing, _
                        BarcodeOrientation.RightFacing
                        ' Without WidthPerModule the sideways orientations only trade sides.
                        ' Example: a 300 x 100 target gives a drawing width of 100 and a drawing
                        ' height of 300.
                        drawingWidth = drawingHeight
                        drawingHeight = saveDrawingWidth
                End Select
            End If

            ' swap the logical width and height when needed
            Dim width, height As Single
            ' When the orientation argument is sideways, width and height are traded once more. The
            ' two swaps cancel and the rectangle keeps rect's own size.
            If orientation = BarcodeOrientation.BottomFacing OrElse orientation = BarcodeOrientation.TopFacing Then
                width = drawingWidth : height = drawingHeight
            Else
                width = drawingHeight : height = drawingWidth
            End If

            ' according to the docs, MSDN, the Page unit cannot be set to World. 
            ' see text here: <<The GraphicsUnit enumeration contains members for the following measurement systems: 
            ' pixels, points, 1/75 inch, inch, millimeter, display, and document. 
            ' Some of these enumeration members appear to denote physical units, but 
            ' are really only serving as placeholders for the value world, which has 
            ' no certain size or measure but is defined when you apply a transform to 
            ' your Graphics object. See Setting the Page Plane for more information.>>
            ' just to make sure it's safe: only set the page unit if it is known to be a 
            ' physical (not "placeholder") unit
            Select Case unit
                ' World is left out because PageUnit cannot be set to World. With World, the
                ' caller's page unit, page scale and transform are kept, and rect is read in those
                ' units.
                Case GraphicsUnit.Document, GraphicsUnit.Display, GraphicsUnit.Inch, GraphicsUnit.Millimeter, _
                    GraphicsUnit.Pixel, GraphicsUnit.Point
                    g.PageUnit = unit : g.PageScale = scale
                    ' ResetTransform drops any transform the caller had set on g. The saved state
                    ' brings it back afterwards unless NoRestoreGraphicsState was passed.
                    g.ResetTransform()
            End Select

            ' determine our rotation angle based on the orientation argument
            Dim rotDegrees As Integer = 0
            ' GDI+ angles turn clockwise in its y-down space. LeftFacing turns by 90, TopFacing by
            ' 180 and RightFacing by 270. BottomFacing and any other value keep 0, which skips the
            ' transform block entirely.
            Select Case orientation
                Case BarcodeOrientation.RightFacing
                    rotDegrees = 270
                Case BarcodeOrientation.TopFacing
                    rotDegrees = 180
                Case BarcodeOrientation.LeftFacing
                    rotDegrees = 90
            End Select

            ' form a rectangle with the appropriate width and height
            Dim rcFinal As New RectangleF(rect.X, rect.Y, width, height)

            ' do we need to transform our rectangle? (only if we're rotating)
            Dim xformM As Matrix = Nothing
            If rotDegrees <> 0 Then
                ' The rotation pivots about the centre of the logical rectangle, measured from
                ' rect's top-left corner using the width and height after the swaps.
                Dim midPt As New PointF(rect.X + width / 2.0F, rect.Y + height / 2.0F)
                ' Graphics.Transform returns a copy, so the rotated matrix has to be assigned back
                ' before the rotation takes effect. The rotation is combined with whatever
                ' transform g carries at this point.
                Dim xform As Matrix = g.Transform
                If xform Is Nothing Then
                    xform = New Matrix()
                End If
                ' RotateAt prepends by default, so drawing coordinates are rotated first and then
                ' passed through the existing transform.
                xform.RotateAt(rotDegrees, midPt)
                g.Transform = xform

                ' transform the four corners to obtain the bounding box to determine 
                ' the final rectangle to use for our non-graphic text drawing
                Dim ptsC As PointF() = {New PointF(rect.X, rect.Y), _
                    New PointF(rect.X + width, rect.Y), _
                    New PointF(rect.X + width, rect.Y + height), _
                    New PointF(rect.X, rect.Y + height)}
                Dim pts As PointF() = ptsC
                xformM = New Matrix()
                xformM.RotateAt(rotDegrees, midPt)
                ' TransformPoints rewrites the array in place. xformM holds only the rotation, not
                ' the transform already on g, so the corners turn about the same centre that g now
                ' uses. Example: a 300 x 100 rectangle at (0, 0) turned 90 degrees about (150, 50)
                ' has its corners at (200, -100), (200, 200), (100, 200) and (100, -100).
                xformM.TransformPoints(pts)

                ' sort the points by their Y-values (simple bubble sort)
                Dim ii, jj As Integer
                ' Sorting by Y puts the two upper corners in slots 0 and 1 and the two lower ones
                ' in slots 2 and 3. Only right-angle turns occur, so the box stays axis-aligned
                ' and each edge's two corners share a Y value up to rounding.
                For ii = 0 To 3
                    For jj = ii + 1 To 3
                        If pts(jj).Y < pts(ii).Y Then
                            Dim temp As PointF = pts(ii)
                            pts(ii) = pts(jj)
                            pts(jj) = temp
                        End If
                    Next
                Next
                ' if the top-left corner is on the right hand of the top-right corner, 
                ' swap them
                If pts(0).X > pts(1).X Then
                    ' Slots 0 and 1 are put in left-to-right order, so slot 0 becomes the top-left
                    ' corner that the final rectangle is anchored at.
                    Dim temp As PointF = pts(0)
                    pts(0) = pts(1)
                    pts(1) = temp
                End If
                ' if the bottom-left corner is on the right of the bottom-right corner,
                ' swap them
                If pts(3).X > pts(2).X Then
                    ' Slots 3 and 2 are put in left-to-right order, so slot 3 is bottom-left. The
                    ' height below is measured from slot 0 to slot 3.
                    Dim temp As PointF = pts(3)
                    pts(3) = pts(2)
                    pts(2) = temp
                End If

                Dim newWidth, newHeight As Single
                ' The edge lengths give the size of the turned box. In the example above, (100,
                ' -100) to (200, -100) is 100 wide and (100, -100) to (100, 200) is 300 high, so
                ' rcFinal is (100, -100, 100, 300).
                newWidth = CType(Math.Sqrt((pts(1).X - pts(0).X) * (pts(1).X - pts(0).X) + _
                    (pts(1).Y - pts(0).Y) * (pts(1).Y - pts(0).Y)), Single)
                newHeight = CType(Math.Sqrt((pts(3).X - pts(0).X) * (pts(3).X - pts(0).X) + _
                    (pts(3).Y - pts(0).Y) * (pts(3).Y - pts(0).Y)), Single)
                ' rcFinal is replaced only when a rotation is applied. For BottomFacing it keeps
                ' rect's position with the width and height worked out above.
                rcFinal = New RectangleF(pts(0), New SizeF(newWidth, newHeight))
            End If

            ' create a barcode painter and have it draw the graphics for us
            Dim bp As New BarcodePainter(Me, g, rcFinal, flags, font, clrFore, clrBack)
            ' The painter receives the final rectangle, the merged flags and the message. The
            ' message is Nothing unless text-only mode was chosen above.
            bp.Draw(textOnlyString)

            ' restore g to its previous state
            If Not st Is Nothing Then
                ' st is Nothing only when NoRestoreGraphicsState was set.
                g.Restore(st)
            End If
        End Sub 'Draw


#End Region ' Draw Methods


#Region " Enumerate Barcode Types And Enumerate Bars "


        ''' <summary>
        ''' Returns an enumerator to enumerate the supported barcode types/symbologies.
        ''' </summary>
        ''' <returns>
        ''' A <see cref="BarcodeTypeEnumerator"></see> object that can be used to 
        ''' enumerate the supported barcode types/symbologies.</returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Returns an enumerator to enumerate the supported barcode types/symbologies.")> _
        Public Shared Function EnumerateBarcodeTypes() As BarcodeTypeEnumerator
            Return New BarcodeTypeEnumerator()
        End Function 'EnumerateBarcodeTypes


        ''' <summary>
        ''' Returns an enumerator to enumerate the bars in the barcode image.
        ''' </summary>
        ''' <param name="moduleWidth">
        ''' Specifies the width of the barcode bars/spaces.</param>
        ''' <returns>
        ''' A <see cref="BarEnumerator"></see> to be used to enumerate 
        ''' the bars in the barcode image.
        ''' </returns>
        ''' <overloads>
        ''' Returns an enumerator to enumerate the bars in the barcode image.
        ''' </overloads>
        ''' <remarks>
        ''' </remarks>
        <Description("Returns an enumerator to enumerate the bars in the barcode image.")> _
        Public Function EnumerateBars(ByVal moduleWidth As Integer) As BarEnumerator
            Return New BarEnumerator(Me, moduleWidth)
        End Function 'EnumerateBars


#End Region ' Enumerate Barcode Types And Enumerate Bars


#Region " Get/Set Barcode "


        ''' <summary>
        ''' Gets the actual add-on barcode data corresponding to the add-on barcode image.
        ''' </summary>
        ''' <returns>
        ''' An array of characters representing the actual add-on barcode data.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the actual add-on barcode data corresponding to the add-on barcode image.")> _
        Public Function GetActualAddOnData() As Char()
            Return SafeCloneCharArray(Me._symbol.GetAddOnText(True))
        End Function 'GetActualAddOnData


        ''' <summary>
        ''' Gets the actual data corresponding to the barcode image.
        ''' </summary>
        ''' <returns>
        ''' An array of characters representing the actual data corresponding to 
        ''' the barcode image.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the actual data corresponding to the barcode image.")> _
        Public Function GetActualData() As Char()
            Return SafeCloneCharArray(Me._symbol.GetText(True))
        End Function 'GetActualData


        ''' <summary>
        ''' Gets the add-on barcode caption.
        ''' </summary>
        ''' <returns>
        ''' An array of characters representing the add-on barcode caption.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the add-on barcode caption")> _
        Public Function GetAddOnCaption() As Char()
            Return SafeCloneCharArray(Me._acAddOnMsg)
        End Function 'GetAddOnCaption


        ''' <summary>
        ''' Gets the add-on barcode data.
        ''' </summary>
        ''' <returns>
        ''' An array of characters representing the add-on barcode data.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the add-on barcode data.")> _
        Public Function GetAddOnData() As Char()
            Return SafeCloneCharArray(Me._acOrigAddOnData)
        End Function 'GetAddOnData


        ''' <summary>
        ''' Gets the barcode characteristics given a barcode type.
        ''' </summary>
        ''' <param name="barcodeType">
        ''' A <see cref="BarcodeType"></see> value specifying the barcode type.
        ''' </param>
        ''' <returns>
        ''' A <see cref="BarcodeCharacteristics"></see> combination for the specified
        ''' barcode type.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the barcode characteristics given a barcode type.")> _
        Public Shared Function GetBarcodeCharacteristics(ByVal barcodeType As BarcodeType) As BarcodeCharacteristics
            Dim bc As BarcodeCharacteristics = CType(0, BarcodeCharacteristics)
            Select Case barcodeType
                ' Only the add-on variants, the _2 and _5 types, report HasAddOn. Every other type
                ' returns no characteristics.
                Case BarcodeType.EAN13_2, BarcodeType.EAN13_5, _
                    BarcodeType.EAN8_2, BarcodeType.EAN8_5, _
                    BarcodeType.UPCA_2, BarcodeType.UPCA_5, _
                    BarcodeType.UPCE_2, BarcodeType.UPCE_5
                    bc = bc Or BarcodeCharacteristics.HasAddOn
            End Select
            Return bc
        End Function 'GetBarcodeCharacteristics


        ''' <summary>
        ''' Gets the default draw flags given a barcode type.
        ''' </summary>
        ''' <param name="barcodeType">
        ''' A <see cref="BarcodeType"></see> value specifying the barcode type.
        ''' </param>
        ''' <returns>
        ''' A <see cref="BarcodeDrawFlags"></see> combination specifying the default 
        ''' draw flags appropriate for the specified barcode type.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the default draw flags given a barcode type.")> _
        Public Shared Function GetBarcodeDefaultDrawFlags(ByVal barcodeType As BarcodeType) As BarcodeDrawFlags
            Select Case barcodeType
                Case BarcodeType.POSTNET, BarcodeType.PLANET, BarcodeType.ROYALMAIL
                    ' Postnet barcode is never captioned.
                    ' Royal mail barcode is in horizontal format. Hence only bars.
                    ' Planet barcode is basically the same type as Postnet.
                    Return BarcodeDrawFlags.HideMainText
                Case BarcodeType.CODE39, BarcodeType.CODE39CHECK
                    ' Show the start and stop character (*) by default.
                    Return BarcodeDrawFlags.ShowCode39StartStop
                Case Else
                    Return CType(0, BarcodeDrawFlags)
            End Select
        End Function 'GetBarcodeDefaultDrawFlags


        ''' <summary>
        ''' Gets the default draw flags mask given a barcode type.
        ''' </summary>
        ''' <param name="barcodeType">
        ''' A <see cref="BarcodeType"></see> value specifying the barcode type.
        ''' </param>
        ''' <returns>
        ''' A <see cref="BarcodeDrawFlags"></see> combination representing the 
        ''' default draw flags mask specific to the barcode type.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the default draw flags mask given a barcode type.")> _
        Public Shared Function GetBarcodeDrawFlagsMask(ByVal barcodeType As BarcodeType) As BarcodeDrawFlags
            ' The six type-specific flags start out excluded and every other bit stays allowed.
            ' Each case adds back the flags its type supports. Example: EAN13 allows UniBarHeight
            ' but not NoUpcSmallFont, ShowCode39StartStop or the add-on text flags.
            Dim excludeMask As BarcodeDrawFlags = BarcodeDrawFlags.AddOnTextAtBottom Or _
                BarcodeDrawFlags.AddOnTextAtTop Or BarcodeDrawFlags.HideAddOnText Or _
                BarcodeDrawFlags.NoUpcSmallFont Or BarcodeDrawFlags.ShowCode39StartStop Or _
                BarcodeDrawFlags.UniBarHeight

            ' default to excluding all the flags
            excludeMask = Not excludeMask
            Select Case barcodeType
                Case BarcodeType.EAN13, BarcodeType.EAN8
                    ' Unibarheight supported by EAN8 & EAN13
                    Return excludeMask Or BarcodeDrawFlags.UniBarHeight
                Case BarcodeType.UPCA, BarcodeType.UPCE
                    ' Unibarheight and UPC-E small font supported by UPCA & UPCE
                    Return excludeMask Or BarcodeDrawFlags.NoUpcSmallFont Or _
                        BarcodeDrawFlags.UniBarHeight
                Case BarcodeType.CODE39, BarcodeType.CODE39CHECK
                    ' Show Code39 start and stop char is supported by CODE39 & CODE39CHECK
                    Return excludeMask Or BarcodeDrawFlags.ShowCode39StartStop
                Case BarcodeType.CODABAR, BarcodeType.C2OF5, _
                    BarcodeType.INTERLEAVED2OF5, BarcodeType.EAN128A, _
                    BarcodeType.EAN128B, BarcodeType.EAN128C, _
                    BarcodeType.CODE93, BarcodeType.CODE128A, _
                    BarcodeType.CODE128B, BarcodeType.CODE128C, _
                    BarcodeType.MSIPLESSEYCHECK10, BarcodeType.MSIPLESSEYCHECK1010, _
                    BarcodeType.MSIPLESSEYCHECK11, BarcodeType.MSIPLESSEYCHECK1110
                    Return excludeMask
                Case BarcodeType.EAN13_2, BarcodeType.EAN13_5, _
                    BarcodeType.EAN8_2, BarcodeType.EAN8_5
                    Return excludeMask Or BarcodeDrawFlags.AddOnTextAtBottom Or _
                        BarcodeDrawFlags.AddOnTextAtTop Or _
                        BarcodeDrawFlags.HideAddOnText Or _
                        BarcodeDrawFlags.UniBarHeight
                Case BarcodeType.UPCA_2, BarcodeType.UPCA_5, _
                    BarcodeType.UPCE_2, BarcodeType.UPCE_5
                    Return excludeMask Or BarcodeDrawFlags.AddOnTextAtBottom Or _
                        BarcodeDrawFlags.AddOnTextAtTop Or _
                        BarcodeDrawFlags.HideAddOnText Or _
                        BarcodeDrawFlags.NoUpcSmallFont Or _
                        BarcodeDrawFlags.UniBarHeight
                ' The postal types also clear the bits given by the literal below.
                Case BarcodeType.POSTNET, BarcodeType.ROYALMAIL, BarcodeType.PLANET
                    ' Some draw flags are not supported here
                    Return excludeMask And CType(-263713L, BarcodeDrawFlags)
                ' MSIPLESSEY and any type not listed get the same mask as the linear types above.
                Case Else
                    Return excludeMask
            End Select
        End Function 'GetBarcodeDrawFlagsMask

        ''' <summary>
        ''' Gets the barcode caption.
        ''' </summary>
        ''' <returns>
        ''' An array of characters representing the barcode caption.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the barcode caption")> _
        Public Function GetCaption() As Char()
            Return SafeCloneCharArray(Me._acMsg)
        End Function 'GetCaption


        ''' <summary>
        ''' Gets the check character(s) of the barcode data.
        ''' </summary>
        ''' <returns>
        ''' An array of characters representing the check character(s) of the 
        ''' barcode data.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the check character(s) of the barcode data.")> _
        Public Function GetCheckChars() As Char()
            ' Nothing from the symbol means there are no check characters, and Nothing is passed
            ' on.
            Dim acCk As Char() = Me._symbol.GetCheckchars()
            If acCk Is Nothing Then
                Return Nothing
            End If

            Dim i As Integer
            ' Only the Code 128 and EAN-128 types get the 0x80 mark. Every other type, Code 93 and
            ' POSTNET included, returns its check characters unmarked.
            Select Case Me._type
                Case BarcodeType.CODE128A, BarcodeType.CODE128B, _
                    BarcodeType.CODE128C, BarcodeType.EAN128A, _
                    BarcodeType.EAN128B, BarcodeType.EAN128C
                    i = 0
                Case BarcodeType.CODE93, BarcodeType.POSTNET
                    ' no double width chars
                    Return acCk
                Case Else
                    Return acCk
            End Select

            ' Each check character is marked by setting bit 0x80. Example: "A" (0x41) becomes
            ' 0xC1. GetDefaultCaption drops characters that carry this bit.
            While i < acCk.Length
                ' mark each check character with the 0x80 value
                acCk(i) = Convert.ToChar(AscW(acCk(i)) Or &H80)
                i += 1
            End While
            Return acCk
        End Function 'GetCheckChars


        ''' <summary>
        ''' Gets the barcode data.
        ''' </summary>
        ''' <returns>
        ''' An array of characters representing the barcode data.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the barcode data.")> _
        Public Function GetData() As Char()
            Return SafeCloneCharArray(Me._acOrigData)
        End Function 'GetData


        ''' <summary>
        ''' Gets the default barcode caption.
        ''' </summary>
        ''' <returns>
        ''' An array of characters representing the default barcode caption.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the default barcode caption.")> _
        Public Function GetDefaultCaption() As Char()
            Return SafeCloneCharArray(Me.GetDefaultCaption(Me.DrawFlagsFromProperties))
        End Function 'GetDefaultCaption

        ''' <summary>
        ''' Builds the caption from the symbol's full text. It adds the Code 39 asterisks when the
        ''' flag asks for them and drops every character that has bit 0x80 set. Returns Nothing when
        ''' the symbol has no text.
        ''' </summary>
        Friend Function GetDefaultCaption(ByVal drawFlags As BarcodeDrawFlags) As Char()
            Dim acMsg As Char() = Me._symbol.GetText(False)
            If acMsg Is Nothing Then
                Return Nothing
            End If

            ' The asterisks are added only for the two Code 39 types. The test uses the passed
            ' flags, not the property.
            If (Me._type = BarcodeType.CODE39 OrElse Me._type = BarcodeType.CODE39CHECK) AndAlso _
                (drawFlags And BarcodeDrawFlags.ShowCode39StartStop) <> 0 Then
                ' show the start stop chars
                Dim msgData As Char() = New Char(acMsg.Length + 1) {}
                ' Example: "ABC" becomes "*ABC*", two characters longer than the symbol text.
                msgData(0) = "*"c
                Array.Copy(acMsg, 0, msgData, 1, acMsg.Length)
                msgData(acMsg.Length + 1) = "*"c
                acMsg = msgData
            Else
                ' don't show the start-stop chars: make a copy of the arrray
                Dim msgData As Char() = New Char(acMsg.Length - 1) {}
                ' The copy keeps the loop below from altering the array the symbol returned. An
                ' empty text gives an empty array.
                Array.Copy(acMsg, 0, msgData, 0, acMsg.Length)
                acMsg = msgData
            End If

            ' now strip the double-width character mask if any
            Dim i, j, acMsg_Length As Integer
            acMsg_Length = acMsg.Length
            ' Each pass finds the first character with bit 0x80 set and removes it by shifting the
            ' rest one place left. Passes repeat until no such character is left. Any character
            ' whose code has that bit set is removed, for example U+00E9, not only the ones marked
            ' by GetCheckChars.
            While True
                i = 0
                Do While i < acMsg_Length
                    If (AscW(acMsg(i)) And &H80) <> 0 Then
                        Exit Do
                    End If
                    i += 1
                Loop
                If i >= acMsg_Length Then
                    Exit While
                End If
                ' i now points at the start position of the double-width char
                i += 1
                Do While i < acMsg_Length
                    acMsg(i - 1) = acMsg(i)
                    i += 1
                Loop
                ' The logical length shrinks by one per removal while the array keeps its size, so
                ' the loops are bounded by acMsg_Length. Example: "12", a marked character and "3"
                ' give "123", a length of 3 in a 4-slot array.
                acMsg_Length -= 1
            End While

            If acMsg_Length < acMsg.Length Then
                ' re-allocate it with the exact size
                Dim acMsg2 As Char() = New Char(acMsg_Length - 1) {}
                ' The array is trimmed to the exact length only when something was removed.
                ' Otherwise the copy made above is returned as it is.
                Array.Copy(acMsg, 0, acMsg2, 0, acMsg_Length)
                acMsg = acMsg2
            End If
            Return acMsg
        End Function 'GetDefaultCaption


        ''' <summary>
        ''' Gets the full barcode data including any check character(s).
        ''' </summary>
        ''' <returns>
        ''' An array of characters representing the full barcode data including
        ''' any check character(s).
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Gets the full barcode data including any check character(s).")> _
        Public Function GetFullData() As Char()
            Return SafeCloneCharArray(Me._symbol.GetText(False))
        End Function 'GetFullData


        ''' <summary>
        ''' Returns the message to be drawn in lieu of the barcode when data is 
        ''' invalid.
        ''' </summary>
        ''' <returns>
        ''' A string containing the text to be drawn.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        Private Function GetProblemText() As String
            ' Only DisplayInvalid produces text here. DrawBackgroundOnly and DisplayTextOnly are
            ' handled through DrawFlagsFromProperties.
            If Me._bDataInvalid OrElse Me._bAddOnDataInvalid Then
                If Me._invalidDataAction = InvalidDataAction.DisplayInvalid Then
                    Return "Invalid Data"
                End If
            End If
            Return Nothing
        End Function 'GetProblemText


        ''' <summary>
        ''' Resets the barcode properties to their default values.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <Description("Resets the barcode properties to default values.")> _
        Public Sub ResetProperties()
            ' Restores appearance settings only. Type, data, captions and the width and clear-area
            ' collections keep their values.
            Me._font = New Font("Arial", 9.0F, FontStyle.Regular)
            Me._invalidDataAction = InvalidDataAction.DisplayInvalid
            Me._orientation = BarcodeOrientation.BottomFacing
            Me._textAlignment = BarcodeTextPosition.Below
            Me._addOnTextAlignment = BarcodeTextPosition.Above
            Me._horzAlignment = BarcodeHorizontalAlignment.Left
            Me._vertAlignment = BarcodeVerticalAlignment.Top
            Me._stretchText = True
            Me._uniBarHeight = False
            Me._showCode39StartStop = True
            Me._upcSmallFont = True
            Me._retainAspectRatio = False
            Me._pixelAligned = True
            Me._clrBack = Color.White
            Me._clrFore = Color.Black
            Me._raiseBottomTextBy = 0.0F
            Me._lowerTopTextBy = 0.0F
            Me.OnBarcodeChanged(EventArgs.Empty)
        End Sub 'ResetProperties


        ''' <summary>
        ''' Sets the add-on barcode caption.
        ''' </summary>
        ''' <param name="caption">
        ''' An array of characters containing the add-on barcode caption.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        <Description("Sets the add-on barcode caption")> _
        Public Sub SetAddOnCaption(ByVal caption As Char())
            ' An empty caption is stored as Nothing, so AddOnCaption then reads back as Nothing
            ' rather than an empty string. The array is cloned, so later changes by the caller
            ' have no effect.
            If caption IsNot Nothing AndAlso caption.Length > 0 Then
                Me._acAddOnMsg = DirectCast(caption.Clone(), Char())
            Else
                Me._acAddOnMsg = Nothing
            End If
            Me.OnBarcodeChanged(EventArgs.Empty)
        End Sub 'SetAddOnCaption


        ''' <summary>
        ''' Sets the add-on barcode data.
        ''' </summary>
        ''' <param name="data">
        ''' An array of characters containing the add-on barcode data.
        ''' </param>
        ''' <returns>
        ''' True if the add-on data is valid.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Sets the add-on barcode data.")> _
        Public Function SetAddOnData(ByVal data As Char()) As Boolean
            ' The data is marked as user-set even when it is Nothing or empty, so later type
            ' changes reapply it instead of loading defaults.
            Me._acOrigAddOnData = Nothing
            Me._addOnDataFromUser = True
            If data IsNot Nothing Then
                Me._acOrigAddOnData = DirectCast(data.Clone(), Char())
            End If
            ' Empty add-on data leaves the symbol's add-on text unchanged. It is invalid only for
            ' types that need an add-on.
            If data Is Nothing OrElse data.Length = 0 Then
                ' no add-on data is only valid for barcodes without an add-on
                If (Me.Characteristics And BarcodeCharacteristics.HasAddOn) <> 0 Then
                    Me._bAddOnDataInvalid = True
                Else
                    Me._bAddOnDataInvalid = False
                End If
            Else
                ' For types without an add-on the data is stored but not validated, and the method
                ' returns True at once.
                If (Me.Characteristics And BarcodeCharacteristics.HasAddOn) = 0 Then
                    Me._bAddOnDataInvalid = False
                    Return True
                End If
                ' The symbol decides validity. DataInvalid for the main data is not affected.
                Me._bAddOnDataInvalid = Not Me._symbol.SetAddOnText(data)
            End If
            Me.OnBarcodeChanged(EventArgs.Empty)
            Return Not Me._bAddOnDataInvalid
        End Function 'SetAddOnData


        ''' <summary>
        ''' Sets the barcode caption.
        ''' </summary>
        ''' <param name="caption">
        ''' An array of characters containing the barcode caption.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        <Description("Sets the barcode caption")> _
        Public Sub SetCaption(ByVal caption As Char())
            ' Same rule as SetAddOnCaption: an empty caption is stored as Nothing.
            If caption IsNot Nothing AndAlso caption.Length > 0 Then
                Me._acMsg = DirectCast(caption.Clone(), Char())
            Else
                Me._acMsg = Nothing
            End If
            Me.OnBarcodeChanged(EventArgs.Empty)
        End Sub 'SetCaption


        ''' <summary>
        ''' Sets the copyright text.
        ''' </summary>
        ''' <param name="text">
        ''' The copyright text.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Never), _
            Description("Sets the copyright text.")> _
        Public Shared Sub SetCopyrightText(ByVal text As String)
            _copyrightText = text
        End Sub 'SetCopyrightText


        ''' <summary>
        ''' Sets the barcode data.
        ''' </summary>
        ''' <param name="data">
        ''' An array of characters containing the barcode data.
        ''' </param>
        ''' <returns>
        ''' True if the data is valid.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Sets the barcode data.")> _
        Public Function SetData(ByVal data As Char()) As Boolean
            ' While the trial has expired, the call leaves data and validity untouched and returns
            ' True.
            If Me.TestExpire() Then
                Return True
            End If
            Me._acOrigData = Nothing
            Me._dataFromUser = True
            If data IsNot Nothing Then
                Me._acOrigData = DirectCast(data.Clone(), Char())
            End If
            ' Nothing or empty data is always invalid and is not passed to the symbol, which keeps
            ' its previous text for drawing.
            If data Is Nothing OrElse data.Length = 0 Then
                Me._bDataInvalid = True
            Else
                Me._acOrigData = DirectCast(data.Clone(), Char())
                Me._bDataInvalid = Not Me._symbol.SetText(Me._acOrigData)
            End If
            Me.OnBarcodeChanged(EventArgs.Empty)
            Return Not Me._bDataInvalid
        End Function 'SetData


        ''' <summary>
        ''' Sets the barcode properties based on the given draw flags.
        ''' </summary>
        ''' <param name="flags">
        ''' A <see cref="BarcodeDrawFlags"></see> combination.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        <Description("Sets the barcode properties based on the given draw flags.")> _
        Public Sub SetPropertiesFromDrawFlags(ByVal flags As BarcodeDrawFlags)
            ' main text position
            If (flags And BarcodeDrawFlags.MainTextAtTop) <> 0 Then
                Me._textAlignment = BarcodeTextPosition.Above
            End If
            ' The position checks run in order, so when several bits of one group are set the
            ' later check wins: HideMainText over MainTextAtBottom over MainTextAtTop. The add-on
            ' and alignment groups follow the same rule: Right over Center over Left, and Bottom
            ' over Middle over Top.
            If (flags And BarcodeDrawFlags.MainTextAtBottom) <> 0 Then
                Me._textAlignment = BarcodeTextPosition.Below
            End If
            If (flags And BarcodeDrawFlags.HideMainText) <> 0 Then
                Me._textAlignment = BarcodeTextPosition.NotShown
            End If

            ' add-on text position
            If (flags And BarcodeDrawFlags.AddOnTextAtTop) <> 0 Then
                Me._addOnTextAlignment = BarcodeTextPosition.Above
            End If
            If (flags And BarcodeDrawFlags.AddOnTextAtBottom) <> 0 Then
                Me._addOnTextAlignment = BarcodeTextPosition.Below
            End If
            If (flags And BarcodeDrawFlags.HideAddOnText) <> 0 Then
                Me._addOnTextAlignment = BarcodeTextPosition.NotShown
            End If

            ' stretch text
            If (flags And BarcodeDrawFlags.NoStretchText) <> 0 Then
                Me._stretchText = False
            End If

            ' horz alignment
            If (flags And BarcodeDrawFlags.Left) <> 0 Then
                Me._horzAlignment = BarcodeHorizontalAlignment.Left
            End If
            If (flags And BarcodeDrawFlags.Center) <> 0 Then
                Me._horzAlignment = BarcodeHorizontalAlignment.Center
            End If
            If (flags And BarcodeDrawFlags.Right) <> 0 Then
                Me._horzAlignment = BarcodeHorizontalAlignment.Right
            End If

            ' vert alignment
            If (flags And BarcodeDrawFlags.Top) <> 0 Then
                Me._vertAlignment = BarcodeVerticalAlignment.Top
            End If
            If (flags And BarcodeDrawFlags.Middle) <> 0 Then
                Me._vertAlignment = BarcodeVerticalAlignment.Middle
            End If
            If (flags And BarcodeDrawFlags.Bottom) <> 0 Then
                Me._vertAlignment = BarcodeVerticalAlignment.Bottom
            End If

            ' uni bar height
            If (flags And BarcodeDrawFlags.UniBarHeight) <> 0 Then
                Me._uniBarHeight = True
            End If

            ' show code 39 startstop
            If (flags And BarcodeDrawFlags.ShowCode39StartStop) <> 0 Then
                ' The boolean flags switch a setting only one way. An absent flag never restores
                ' the other state, so this method is not the inverse of DrawFlagsFromProperties.
                Me._showCode39StartStop = True
            End If

            ' upc small font
            If (flags And BarcodeDrawFlags.NoUpcSmallFont) <> 0 Then
                Me._upcSmallFont = False
            End If

            ' retain aspect ratio
            If (flags And BarcodeDrawFlags.RetainAspectRatio) <> 0 Then
                Me._retainAspectRatio = True
            End If

            ' pixel aligned
            If (flags And BarcodeDrawFlags.NotPixelAligned) <> 0 Then
                Me._pixelAligned = False
            End If

            ' One change event is raised for the whole batch.
            Me.OnBarcodeChanged(EventArgs.Empty)
        End Sub 'SetPropertiesFromDrawFlags


#End Region ' Get/Set Barcode


#Region " Copyright, Trial Expiration and Special Processing "


        Private Shared _debugText As String

        ''' <summary>
        ''' Sets the shared settled date used by TestExpire and returns "success" or the text of the
        ''' last failure. A zero argument reads the date from the file in the temp directory. Any
        ''' other value is unscrambled and written to that file.
        ''' </summary>
        Private Shared Function HandleTrialVersionExpiration(ByVal scrambledSettledDate As Integer) As String
            ' get the date today
            _settledDate = TodaysDate()

            ' Errors are reported through this string, never thrown, and the shared constructor
            ' keeps the string for SpecialProcess("debug"). _settledDate starts as today, so it
            ' stays today when no stored date can be read.
            Dim result As String = "success"

            ' the file is located in the temp directory
            Dim tempDir As String = Nothing
            Try
                ' An unset or empty "temp" variable ends the call before any file access, leaving
                ' the settled date at today.
                tempDir = Environment.GetEnvironmentVariable("temp")
            Catch exTmp As Exception
                Return exTmp.ToString()
            End Try

            If tempDir Is Nothing OrElse tempDir = String.Empty Then
                Return "Empty path"
            End If

            ' The settled date is kept in a hidden file directly in the temp directory.
            Dim fileName As String = tempDir + "\.eztarneb"
            ' now try to read the settled date from an existing file:
            Dim fs As FileStream = Nothing
            Dim s As String = Nothing
            Try
                ' Zero asks for the stored value. A non-zero argument skips the read and leaves s
                ' as Nothing, so the value is written back to the file below.
                If scrambledSettledDate = 0 Then
                    ' OpenOrCreate makes an empty file on first use. In that case ReadLine returns
                    ' Nothing and today's date is stored below.
                    fs = New FileStream(fileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read)
                    Dim sr As New StreamReader(fs)
                    s = sr.ReadLine()
                    sr.Close()
                    fs.Close()

                    ' The file holds the date as a decimal integer XORed with _xorFilter, and the
                    ' same XOR restores it.
                    If Not s Is Nothing Then
                        ' the date is stored in scrambled form. Unscramble it
                        _settledDate = Int32.Parse(s) Xor _xorFilter
                    End If
                Else
                    ' The argument is already scrambled, so one XOR gives the plain date.
                    _settledDate = scrambledSettledDate Xor _xorFilter
                End If
            Catch se As System.Security.SecurityException
                result = se.ToString()
            Catch ioe As IOException
                result = ioe.ToString()
            Catch exForm As FormatException
                ' A line that is not a number is treated as missing, so the file is overwritten
                ' with today's date. A number too large for Int32 raises OverflowException
                ' instead. That lands in the general handler and leaves s set, so the file is not
                ' rewritten.
                s = Nothing
            Catch exRand As Exception
                result = exRand.ToString()
            End Try

            ' if we don't have the date (usually it's the first run, 
            ' or the file is removed/modified), store the date in for future use
            If s Is Nothing Then
                ' This is also reached after an IOException or SecurityException during the read,
                ' because s is still Nothing then. The write is tried anyway, and any error it
                ' raises replaces the earlier one in the result.
                Dim dateToStore As Integer = _settledDate Xor _xorFilter

                Try
                    ' FileMode.Create truncates any existing content.
                    fs = New FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.Read)
                    Dim sw As New StreamWriter(fs)
                    sw.WriteLine(dateToStore.ToString())
                    sw.Close()
                    fs.Close()

                    ' After writing, the file is hidden and kept out of the content index.
                    System.IO.File.SetAttributes(fileName, FileAttributes.Hidden Or FileAttributes.NotContentIndexed)
                Catch se As System.Security.SecurityException
                    result = se.ToString()
                Catch ioe As IOException
                    result = ioe.ToString()
                Catch exWrite As Exception
                    result = exWrite.ToString()
                End Try
            End If

            Return result
        End Function 'HandleTrialVersionExpiration


        ''' <summary>
        ''' Converts an image format to a MIME type.
        ''' </summary>
        ''' <param name="format">
        ''' An <see cref="ImageFormat"></see> object specifying the image format 
        ''' to convert to a correspoding MIME type.
        ''' </param>
        ''' <returns>
        ''' A string containing the MIME type (or Nothing if the format is not supported).
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Converts an image format to a MIME type.")> _
        Public Shared Function ImageFormatToMimeType(ByVal format As ImageFormat) As String
            ' Formats are matched by reference against the shared ImageFormat instances. Any other
            ' format, Emf, Wmf, Icon and Exif included, gives Nothing.
            If format Is ImageFormat.Gif Then
                Return "image/gif"
            ElseIf format Is ImageFormat.Png Then
                Return "image/png"
            ElseIf format Is ImageFormat.Jpeg Then
                Return "image/jpeg"
            ElseIf format Is ImageFormat.Tiff Then
                Return "image/tif"
            ElseIf format Is ImageFormat.Bmp Then
                Return "image/bmp"
            End If

            Return Nothing
        End Function 'ImageFormatToMimeType


        ''' <summary>
        ''' Generates a barcode image and writes it to an output stream.
        ''' </summary>
        ''' <param name="imageFormat">
        ''' An <see cref="ImageFormat"></see> value specifying the image format.
        ''' </param>
        ''' <param name="barcodeWidth">
        ''' Specifies the width of the barcode image.
        ''' </param>
        ''' <param name="barcodeHeight">
        ''' Specifies the height of the barcode image.
        ''' </param>
        ''' <param name="isBarWidth">
        ''' Specifies whether the barcodeWidth represents the width of each bar (
        ''' "narrow" bar if applicable).
        ''' </param>
        ''' <param name="transparent">
        ''' Specifies whether to use a transparent background color.
        ''' </param>
        ''' <param name="textOnly">
        ''' Specifies the text to draw in the barcode rectangle.
        ''' </param>
        ''' <param name="os">
        ''' A <see cref="Stream"></see> to write the image to.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        <Description("Generates a barcode image and writes it to an output stream.")> _
        Public Overloads Sub MakeImage(ByVal imageFormat As ImageFormat, _
            ByVal barcodeWidth As Integer, ByVal barcodeHeight As Integer, _
            ByVal isBarWidth As Boolean, ByVal transparent As Boolean, _
            ByVal textOnly As String, ByVal os As Stream)
            ' The image is written and disposed only when os is given.
            ' Only PNG and TIFF keep the alpha; the other formats would write transparent pixels black.
            Dim img As Image = Me.PrepareImage(barcodeWidth, barcodeHeight, _
                isBarWidth, transparent AndAlso (imageFormat Is ImageFormat.Png OrElse imageFormat Is ImageFormat.Tiff), textOnly)
            If Not os Is Nothing Then
                If (imageFormat Is ImageFormat.Jpeg) Then
                    img.Save(os, imageFormat)
                Else
                    img.Save(os, imageFormat)
                End If
                img.Dispose()
            End If
        End Sub 'MakeImage


        ''' <summary>
        ''' Generates the barcode image.
        ''' </summary>
        ''' <param name="barcodeWidth">
        ''' Specifies the width of the barcode image.
        ''' </param>
        ''' <param name="barcodeHeight">
        ''' Specifies the height of the barcode image.
        ''' </param>
        ''' <param name="isBarWidth">
        ''' Specifies whether the barcodeWidth represents the width of each bar.
        ''' </param>
        ''' <param name="transparent">
        ''' Specifies whether to use a transparent background color.
        ''' </param>
        ''' <param name="textOnly">
        ''' Specifies the text to draw in the barcode rectangle.
        ''' </param>
        ''' <returns>
        ''' An <see cref="Image"></see> containing the barcode.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        Friend Function PrepareImage(ByVal barcodeWidth As Integer, ByVal barcodeHeight As Integer, _
            ByVal isBarWidth As Boolean, ByVal transparent As Boolean, _
            ByVal textOnly As String) As Image
            ' Creates a bitmap sized for the barcode and draws it with the current properties. The
            ' caller owns the returned image and must dispose it.
            Dim width, height As Integer
            ' always draw the image pixel aligned
            Dim savePixelAligned As Boolean = Me.PixelAligned
            ' The property is restored after drawing. Both assignments raise BarcodeChanged.
            Me.PixelAligned = True
            Dim modNum As Integer = Me.ModuleCount
            Dim origWidth As Integer
            If isBarWidth Then
                ' With isBarWidth, barcodeWidth is the width of one module. Example: 2 pixels with
                ' 95 modules gives 190.
                barcodeWidth *= modNum
            Else
                origWidth = barcodeWidth
                ' make the width a multiple of the module count
                If barcodeWidth < modNum Then
                    ' Narrower requests are raised to one pixel per module. Example: 50 with 95
                    ' modules gives 95.
                    barcodeWidth = modNum
                ElseIf barcodeWidth > modNum Then
                    ' Wider requests are rounded down to a whole multiple of the module count.
                    ' Example: 300 with 95 modules gives 285.
                    barcodeWidth = (barcodeWidth \ modNum) * modNum
                End If
                If Me._retainAspectRatio Then
                    ' The height is scaled by the same ratio using integer division. Example: 285
                    ' * 100 \ 300 gives 95. With isBarWidth the height is never scaled.
                    barcodeHeight = barcodeWidth * barcodeHeight \ origWidth
                End If
            End If

            ' swap the width and height when needed
            If Me._orientation = BarcodeOrientation.BottomFacing OrElse Me._orientation = BarcodeOrientation.TopFacing Then
                width = barcodeWidth : height = barcodeHeight
            Else
                ' Sideways orientations trade the bitmap's sides. Example: 285 x 100 LeftFacing
                ' gives a 100 x 285 bitmap.
                width = barcodeHeight : height = barcodeWidth
            End If

            Dim img As Image = New Bitmap(width, height, If(transparent, PixelFormat.Format32bppArgb, PixelFormat.Format24bppRgb))
            Dim g As Graphics = Graphics.FromImage(img)
            Dim rc As New Rectangle(0, 0, width, height)
            ' Zero extra flags means only the property-driven flags apply. World keeps the bitmap
            ' graphics' own page unit, so the rectangle is in pixels.
            Me.Draw(g, rc, GraphicsUnit.World, 1.0F, CType(0, BarcodeDrawFlags), textOnly)
            Me.PixelAligned = savePixelAligned
            g.Dispose()
            ' The background is drawn opaque, so it is made transparent only once drawn.
            If transparent Then
                DirectCast(img, Bitmap).MakeTransparent(Me._clrBack)
            End If
            Return img
        End Function 'PrepareImage


        ''' <summary>
        ''' Generates a barcode image and saves it to a file.
        ''' </summary>
        ''' <param name="imageType">
        ''' An <see cref="ImageFormat"></see> value specifying the image format.
        ''' </param>
        ''' <param name="barcodeWidth">
        ''' Specifies the width of the barcode image.
        ''' </param>
        ''' <param name="barcodeHeight">
        ''' Specifies the height of the barcode image.
        ''' </param>
        ''' <param name="isBarWidth">
        ''' Specifies whether the barcodeWidth represents the width of each bar.
        ''' </param>
        ''' <param name="transparent">
        ''' Specifies whether to use a transparent background color.
        ''' </param>
        ''' <param name="textOnly">
        ''' Specifies the text to draw in the barcode rectangle.
        ''' </param>
        ''' <param name="pathFile">
        ''' Specifies the path of the file to write.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        <Description("Generates a barcode image and saves it to a file.")> _
        Public Sub SaveImage(ByVal imageType As ImageFormat, _
            ByVal barcodeWidth As Integer, ByVal barcodeHeight As Integer, _
            ByVal isBarWidth As Boolean, ByVal transparent As Boolean, _
            ByVal textOnly As String, ByVal pathFile As String)
            ' File.Create creates the file, or empties one that exists.
            Dim fs As FileStream = System.IO.File.Create(pathFile)
            Me.MakeImage(imageType, barcodeWidth, barcodeHeight, isBarWidth, transparent, textOnly, fs)
            fs.Close()
        End Sub 'SaveImage


        ''' <summary>
        ''' Does special processing.
        ''' </summary>
        ''' <param name="special">
        ''' The special processing command.
        ''' </param>
        ''' <returns>
        ''' The result of the processing.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        <Description("Do special processing."), _
            EditorBrowsable(EditorBrowsableState.Never)> _
        Public Shared Function SpecialProcess(ByVal special As String) As String
            ' "debug" returns the message from the trial-date handling run by the shared
            ' constructor, or Nothing when it did not run. A Nothing argument passes this test,
            ' because VB compares Nothing as an empty string, and then throws
            ' NullReferenceException on Length.
            If special = "debug" Then
                Return _debugText
            End If

            Dim dateValue, scrambled As Integer
            ' "scramble" followed by a number returns that number XORed with _xorFilter.
            ' Int32.Parse can throw FormatException or OverflowException here, and this branch has
            ' no handler.
            If special.Length > 8 AndAlso special.Substring(0, 8) = "scramble" Then
                dateValue = Int32.Parse(special.Substring(8))
                scrambled = dateValue Xor _xorFilter
                Return scrambled.ToString()
            End If

            Try
                ' Any other string must parse as an Int32. Only FormatException is caught, so an
                ' overflowing number throws OverflowException to the caller.
                scrambled = Int32.Parse(special)
            Catch exForm As FormatException
                Return "The number format is incorrect."
            End Try

            ' unscramble the date and check that it is plausible
            dateValue = scrambled Xor _xorFilter
            ' The unscrambled value is read as a YYYYMMDD integer. Example: 12345678 gives year
            ' 1234, month 56 and day 78, which is rejected.
            Dim year As Integer = dateValue \ 10000
            Dim month As Integer = dateValue \ 100 Mod 100
            Dim day As Integer = dateValue Mod 100
            ' The day is only checked against 1 to 31, whatever the month. An accepted value
            ' replaces the stored settled date.
            If year >= 2002 AndAlso year <= 2100 AndAlso month >= 1 AndAlso month <= 12 AndAlso _
                day >= 1 AndAlso day <= 31 Then
                ' The still-scrambled value is passed on, because HandleTrialVersionExpiration
                ' unscrambles it itself.
                Return HandleTrialVersionExpiration(scrambled)
            End If

            Return "The number is out of acceptable range."
        End Function 'SpecialProcess


        ''' <summary>
        ''' Recomputes _trialExpired from the shared settled date on each call. Without
        ''' MAKE_TRIAL_VERSION it returns False and leaves _trialExpired unchanged.
        ''' </summary>
        Private Function TestExpire() As Boolean
            If Not MAKE_TRIAL_VERSION Then
                Return False
            End If

            ' get the date today
            Dim today As Integer = TodaysDate()

            ' The day count is approximate: a year counts as 365 days and a month as 30. Example:
            ' from the 31st of one month to the 1st of the next gives 30 - 30 = 0 days. From the
            ' 28th of a 28-day month to the 1st of the next it gives 30 - 27 = 3.
            Dim settledDate As Integer = Barcode._settledDate
            ' the difference in our current approximation is close enough for our purposes
            Dim diff As Integer = _
                ((today \ 10000 - settledDate \ 10000) * 365) + _
                ((today \ 100 Mod 100 - settledDate \ 100 Mod 100) * 30) + _
                (today Mod 100 - settledDate Mod 100)
            ' make sure the trial hasn't expired. also allow a little backward slack
            ' for people whose system clock are not exactly reliable
            If diff > 28 OrElse diff < -2 Then
                ' The trial counts as expired more than 28 days after the settled date, or more
                ' than 2 days before it.
                Me._trialExpired = True
            Else
                Me._trialExpired = False
            End If

            Return Me._trialExpired
        End Function 'TestExpire


        Private Shared _settledDate As Integer 'YMD settled date

        Private Shared Function TodaysDate() As Integer
            Dim dt As Date = Date.Today
            ' Local date as a YYYYMMDD integer, the same encoding the stored date uses. It fits
            ' easily in an Int32.
            Return dt.Year * 10000 + dt.Month * 100 + dt.Day
        End Function 'TodaysDate


#End Region ' Copyright, Trial Expiration and Special Processing


#Region " Use Default Data "


        ''' <summary>
        ''' Sets the current add-on data to its default value.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <Editorbrowsable(EditorBrowsableState.Never)> _
        Public Sub UseDefaultAddOnData()
            ' Loads the symbol's own add-on text as the data. No BarcodeChanged event is raised
            ' here.
            Me._acOrigAddOnData = Barcode.SafeCloneCharArray(Me._symbol.GetAddOnText(True))
            Me._bAddOnDataInvalid = False
            Me._addOnDataFromUser = False
        End Sub 'UseDefaultAddOnData


        ''' <summary>
        ''' Sets the current data to its default value.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <Editorbrowsable(EditorBrowsableState.Never)> _
        Public Sub UseDefaultData()
            ' Loads the symbol's own text as the data. No BarcodeChanged event is raised here.
            Me._acOrigData = Barcode.SafeCloneCharArray(Me._symbol.GetText(True))
            Me._bDataInvalid = False
            Me._dataFromUser = False
        End Sub 'UseDefaultData


#End Region ' Use Default Data


#Region " Helpers "


        ''' <summary>
        ''' Make an array of char from a string.
        ''' </summary>
        ''' <param name="str">
        ''' A string to convert.
        ''' </param>
        ''' <returns>
        ''' An array of characters containing the string's content.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        Private Shared Function SafeArrayFromString(ByVal str As String) As Char()
            If (str Is Nothing) Then
                Return Nothing
            Else
                Return str.ToCharArray()
            End If
        End Function 'SafeArrayFromString


        ''' <summary>
        ''' Clones a char array.
        ''' </summary>
        ''' <param name="array">
        ''' An array to clone.
        ''' </param>
        ''' <returns>
        ''' A clone of the original array.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        Private Shared Function SafeCloneCharArray(ByVal array As Char()) As Char()
            ' Getters hand out copies, so callers cannot alter the stored arrays.
            If (array Is Nothing) Then
                Return Nothing
            Else
                Return CType(array.Clone(), Char())
            End If
        End Function 'SafeCloneCharArray


        ''' <summary>
        ''' Make a string from an array of characters.
        ''' </summary>
        ''' <param name="array">
        ''' An array of characters containing the string data.
        ''' </param>
        ''' <returns>
        ''' A string containing the characters' content.
        ''' </returns>
        ''' <remarks>
        ''' </remarks>
        Private Shared Function SafeStringFromArray(ByVal array As Char()) As String
            If (array Is Nothing) Then
                Return Nothing
            Else
                Return New String(array)
            End If
        End Function 'SafeStringFromArray


#End Region ' Helpers


#End Region ' Public Methods


#Region " Protected/Friend Properties, Methods, Helpers, Variables "


        ''' <summary>
        ''' Sets the barcode image rectangle.
        ''' </summary>
        ''' <param name="x">
        ''' The x-coordinate of the rectangle.
        ''' </param>
        ''' <param name="y">
        ''' The y-coordinate of the rectangle.
        ''' </param>
        ''' <param name="w">
        ''' The width of the rectangle.
        ''' </param>
        ''' <param name="h">
        ''' The height of the rectangle.
        ''' </param>
        Friend Sub SetActualRectangle(ByVal x As Single, ByVal y As Single, _
            ByVal w As Single, ByVal h As Single)
            Me._rcAll = New RectangleF(x, y, w, h)
        End Sub 'SetActualRectangle


        ''' <summary>
        ''' Sets the main barcode image rectangle.
        ''' </summary>
        ''' <param name="x">
        ''' The x-coordinate of the rectangle.
        ''' </param>
        ''' <param name="y">
        ''' The y-coordinate of the rectangle.
        ''' </param>
        ''' <param name="w">
        ''' The width of the rectangle.
        ''' </param>
        ''' <param name="h">
        ''' The height of the rectangle.
        ''' </param>
        Friend Sub SetActualMainRectangle(ByVal x As Single, ByVal y As Single, _
            ByVal w As Single, ByVal h As Single)
            Me._rcMainBar = New RectangleF(x, y, w, h)
        End Sub 'SetActualMainRectangle


        ''' <summary>
        ''' Sets the add-on barcode image rectangle.
        ''' </summary>
        ''' <param name="x">
        ''' The x-coordinate of the rectangle.
        ''' </param>
        ''' <param name="y">
        ''' The y-coordinate of the rectangle.
        ''' </param>
        ''' <param name="w">
        ''' The width of the rectangle.
        ''' </param>
        ''' <param name="h">
        ''' The height of the rectangle.
        ''' </param>
        Friend Sub SetActualAddOnRectangle(ByVal x As Single, ByVal y As Single, _
            ByVal w As Single, ByVal h As Single)
            Me._rcAddOn = New RectangleF(x, y, w, h)
        End Sub 'SetActualAddOnRectangle


#End Region ' Protected/Friend Properties, Methods, Helpers, Variables


#Region " Events "


        ''' <summary>
        ''' Raised when the barcode changes.
        ''' </summary>
        <Description("Raised when the barcode changes")> _
        Public Event BarcodeChanged As EventHandler


        ''' <summary>
        ''' Raises the barcode changed event.
        ''' </summary>
        ''' <param name="e">
        ''' A <see cref="EventArgs"></see> object specifying the event argument.
        ''' </param>
        ''' <remarks>
        ''' </remarks>
        <Description("Raises the barcode changed event.")> _
        Protected Friend Overridable Sub OnBarcodeChanged(ByVal e As EventArgs)
            ' Every property and data setter raises the event through here. An override that skips
            ' this call stops the event.
            RaiseEvent BarcodeChanged(Me, e)
        End Sub 'OnBarcodeChanged


#End Region ' Events


#Region " Variables "


        Friend _acAddOnMsg As Char()
        Friend _acMsg As Char()

        Friend _acOrigAddOnData As Char()
        Friend _acOrigData As Char()


        Private _addOnDataFromUser As Boolean
        Private _addOnTextAlignment As BarcodeTextPosition

        Friend _bAddOnDataInvalid As Boolean
        ''' <summary>
        ''' Lookup table for ChangeBarcodeType. Each entry pairs a type with its display name and
        ''' the spec class created for it.
        ''' </summary>
        Friend Shared _barcodeTypeObjects As BarcodeTypeInfo() = { _
            New BarcodeTypeInfo(BarcodeType.EAN13, "EAN-13", GetType(EAN13)), _
            New BarcodeTypeInfo(BarcodeType.EAN8, "EAN-8", GetType(EAN8)), _
            New BarcodeTypeInfo(BarcodeType.UPCA, "UPC-A", GetType(UPCA)), _
            New BarcodeTypeInfo(BarcodeType.CODE39CHECK, "Code 39 Check", GetType(Code39Check)), _
            New BarcodeTypeInfo(BarcodeType.CODABAR, "Codabar", GetType(Codabar)), _
            New BarcodeTypeInfo(BarcodeType.CODE39, "Code 39", GetType(Code39)), _
            New BarcodeTypeInfo(BarcodeType.C2OF5, "Code 2 of 5", GetType(C2of5)), _
            New BarcodeTypeInfo(BarcodeType.INTERLEAVED2OF5, "Interleaved 2 of 5", GetType(ITF)), _
            New BarcodeTypeInfo(BarcodeType.UPCE, "UPC-E", GetType(UPCE)), _
            New BarcodeTypeInfo(BarcodeType.EAN13_2, "EAN-13 + 2", GetType(EAN13_2)), _
            New BarcodeTypeInfo(BarcodeType.EAN13_5, "EAN-13 + 5", GetType(EAN13_5)), _
            New BarcodeTypeInfo(BarcodeType.EAN8_2, "EAN-8 + 2", GetType(EAN8_2)), _
            New BarcodeTypeInfo(BarcodeType.EAN8_5, "EAN-8 + 5", GetType(EAN8_5)), _
            New BarcodeTypeInfo(BarcodeType.UPCA_2, "UPC-A + 2", GetType(UPCA_2)), _
            New BarcodeTypeInfo(BarcodeType.UPCA_5, "UPC-A + 5", GetType(UPCA_5)), _
            New BarcodeTypeInfo(BarcodeType.UPCE_2, "UPC-E + 2", GetType(UPCE_2)), _
            New BarcodeTypeInfo(BarcodeType.UPCE_5, "UPC-E + 5", GetType(UPCE_5)), _
            New BarcodeTypeInfo(BarcodeType.EAN128A, "EAN-128 A", GetType(EAN128A)), _
            New BarcodeTypeInfo(BarcodeType.EAN128B, "EAN-128 B", GetType(EAN128B)), _
            New BarcodeTypeInfo(BarcodeType.EAN128C, "EAN-128 C", GetType(EAN128C)), _
            New BarcodeTypeInfo(BarcodeType.CODE93, "Code 93", GetType(Code93)), _
            New BarcodeTypeInfo(BarcodeType.POSTNET, "POSTNET", GetType(Postnet)), _
            New BarcodeTypeInfo(BarcodeType.CODE128A, "Code-128 A", GetType(Code128A)), _
            New BarcodeTypeInfo(BarcodeType.CODE128B, "Code-128 B", GetType(Code128B)), _
            New BarcodeTypeInfo(BarcodeType.CODE128C, "Code-128 C", GetType(Code128C)), _
            New BarcodeTypeInfo(BarcodeType.ROYALMAIL, "Royal Mail (RM4SCC)", GetType(RoyalMail)), _
            New BarcodeTypeInfo(BarcodeType.MSIPLESSEY, MSI.name, GetType(MSI)), _
            New BarcodeTypeInfo(BarcodeType.MSIPLESSEYCHECK10, MsiCheck10.name, GetType(MsiCheck10)), _
            New BarcodeTypeInfo(BarcodeType.MSIPLESSEYCHECK1010, MsiCheck1010.name, GetType(MsiCheck1010)), _
            New BarcodeTypeInfo(BarcodeType.MSIPLESSEYCHECK11, MsiCheck11.name, GetType(MsiCheck11)), _
            New BarcodeTypeInfo(BarcodeType.MSIPLESSEYCHECK1110, MsiCheck1110.name, GetType(MsiCheck1110)) _
           }

        Friend _bDataInvalid As Boolean
        Private _clrBack As Color
        Private _clrFore As Color
        Private Shared _copyrightText As String
        Private _dataFromUser As Boolean
        Private _font As Font
        Private _horzAlignment As BarcodeHorizontalAlignment
        Private _invalidDataAction As InvalidDataAction

        Private _license As License = Nothing

        Friend _lowerTopTextBy As Single

        Private _orientation As BarcodeOrientation
        Private _pixelAligned As Boolean
        Friend _raiseBottomTextBy As Single
        Private _rcAddOn As RectangleF
        Private _rcAll As RectangleF
        Private _rcMainBar As RectangleF
        Private _retainAspectRatio As Boolean
        Private _showCode39StartStop As Boolean
        Private _stretchText As Boolean
        Friend _symbol As BarcodeSymbol
        Private _textAlignment As BarcodeTextPosition
        Private _trialExpired As Boolean
        Friend _type As BarcodeType
        Private _uniBarHeight As Boolean
        Private _upcSmallFont As Boolean
        Private _vertAlignment As BarcodeVerticalAlignment

        ''' <summary>
        ''' Set to False again in the shared constructor before it is tested.
        ''' </summary>
        Private Shared MAKE_TRIAL_VERSION As Boolean = False

#End Region ' Variables


#Region " Constructor "


        Shared Sub New()
            MAKE_TRIAL_VERSION = False
            _copyrightText = Nothing : _debugText = Nothing

            ' The trial date file is touched only in trial builds. Any exception is swallowed, so
            ' type initialisation does not fail here.
            If (MAKE_TRIAL_VERSION) Then
                Try
                    _debugText = HandleTrialVersionExpiration(0)
                Catch
                    ' ignore it
                End Try
            End If
        End Sub 'New


#End Region ' Constructor


#Region " Properties "


        ''' <summary>
        ''' The bar type widths collection.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <Description("Bar type widths collection.")> _
        Public ReadOnly BarTypeWidths As StripeTypeWidthCollection

        ''' <summary>
        ''' The barcode clear area collection.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <Description("Barcode clear areas collection.")> _
        Public ReadOnly ClearAreas As ClearAreaCollection

        ''' <summary>
        ''' The space type widths collection.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <Description("Space type widths collection.")> _
        Public ReadOnly SpaceTypeWidths As StripeTypeWidthCollection


#End Region ' Properties


#Region " Add-On Properties "


        ''' <summary>
        ''' Gets the actual add-on barcode data corresponding to the add-on barcode image.
        ''' </summary>
        <Browsable(False), Category("Data"), _
            Description("Indicates the actual add-on barcode data corresponding to the add-on barcode image.")> _
        Public ReadOnly Property ActualAddOnData() As String
            Get
                Return Barcode.SafeStringFromArray(Me._symbol.GetAddOnText(True))
            End Get
        End Property 'ActualAddOnData


        ''' <summary>
        ''' Indicates the actual rectangle occupied by the add-on barcode.
        ''' </summary>
        <Browsable(False), Category("Layout"), _
            Description("Indicates the actual rectangle occupied by the add-on barcode.")> _
        Public ReadOnly Property ActualAddOnRectangle() As RectangleF
            Get
                Return Me._rcAddOn
            End Get
        End Property


        ''' <summary>
        ''' Gets the actual data corresponding to the barcode image.
        ''' </summary>
        <Category("Data"), Browsable(False), _
            Description("Indicates the actual data corresponding to the barcode image.")> _
        Public ReadOnly Property ActualData() As String
            Get
                Return Barcode.SafeStringFromArray(Me._symbol.GetText(True))
            End Get
        End Property 'ActualData


        ''' <summary>
        ''' Indicates the actual rectangle occupied by the main barcode.
        ''' </summary>
        <Browsable(False), _
            Description("Indicates the actual rectangle occupied by the main barcode."), _
            Category("Layout")> _
        Public ReadOnly Property ActualMainRectangle() As RectangleF
            Get
                Return Me._rcMainBar
            End Get
        End Property


        ''' <summary>
        ''' Indicates the actual rectangle occupied by the entire barcode.
        ''' </summary>
        <Browsable(False), _
            Description("Indicates the actual rectangle occupied by the entire barcode."), _
            Category("Layout")> _
        Public ReadOnly Property ActualRectangle() As RectangleF
            Get
                Return Me._rcAll
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the add-on barcode caption.
        ''' </summary>
        <Description("Specifies the add-on barcode caption"), Category("Data"), Bindable(True)> _
        Public Property AddOnCaption() As String
            Get
                Return Barcode.SafeStringFromArray(Me._acAddOnMsg)
            End Get
            Set(ByVal Value As String)
                Me.SetAddOnCaption(Barcode.SafeArrayFromString(Value))
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the add-on barcode data.
        ''' </summary>
        <Bindable(True), Description("Specifies the add-on barcode data."), _
            RefreshProperties(RefreshProperties.All), Category("Data")> _
        Public Property AddOnData() As String
            Get
                Return Barcode.SafeStringFromArray(Me._acOrigAddOnData)
            End Get
            Set(ByVal Value As String)
                Me.SetAddOnData(DirectCast(Barcode.SafeArrayFromString(Value), Char()))
            End Set
        End Property


        ''' <summary>
        ''' Indicates whether the barcode add-on data is valid.
        ''' </summary>
        <Browsable(False), Category("Data"), _
            Description("Indicates whether the barcode add-on data is valid.")> _
        Public ReadOnly Property AddOnDataInvalid() As Boolean
            Get
                Return Me._bAddOnDataInvalid
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the position of the add-on barcode caption.
        ''' </summary>
        <Description("Specifies the position of the add-on barcode caption."), _
            Category("Appearance"), DefaultValue(BarcodeTextPosition.Above)> _
        Public Property AddOnTextPosition() As BarcodeTextPosition
            Get
                Return Me._addOnTextAlignment
            End Get
            Set(ByVal Value As BarcodeTextPosition)
                Me._addOnTextAlignment = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the background color of the barcode image.
        ''' </summary>
        <DefaultValue("White"), _
            Description("Specifies the background color of the barcode image."), _
            Category("Appearance")> _
        Public Property BackColor() As Color
            Get
                Return Me._clrBack
            End Get
            Set(ByVal Value As Color)
                Me._clrBack = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


#End Region ' Add-On Properties


#Region " Main Barcode Properties "


        Friend ReadOnly Property BarcodeSymbol() As BarcodeSymbol
            Get
                Return Me._symbol
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the barcode type/symbology.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <Description("Specifies the barcode type/symbology."), _
            RefreshProperties(RefreshProperties.All), DefaultValue(BarcodeType.CODE39), _
            Category("Barcode")> _
        Public Property BarcodeType() As BarcodeType
            Get
                Return Me._type
            End Get
            Set(ByVal Value As BarcodeType)
                ' Setting the current type again keeps the symbol and data as they are, but
                ' BarcodeChanged is still raised.
                Me.ChangeBarcodeType(Value, False)
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the barcode caption.
        ''' </summary>
        <Category("Data"), Bindable(True), Description("Specifies the barcode caption")> _
        Public Property Caption() As String
            Get
                Return Barcode.SafeStringFromArray(Me._acMsg)
            End Get
            Set(ByVal Value As String)
                Me.SetCaption(Barcode.SafeArrayFromString(Value))
            End Set
        End Property


        ''' <summary>
        ''' Gets the barcode characteristics.
        ''' </summary>
        <Browsable(False), Category("Barcode"), _
            Description("Indicates the barcode characteristics.")> _
        Public ReadOnly Property Characteristics() As BarcodeCharacteristics
            Get
                Return Barcode.GetBarcodeCharacteristics(Me._type)
            End Get
        End Property 'Characteristics


        ''' <summary>
        ''' Gets the check characters.
        ''' </summary>
        <Description("Indicates the check character(s) of the barcode data."), Category("Data")> _
        Public ReadOnly Property CheckChars() As String
            Get
                Return Barcode.SafeStringFromArray(Me.GetCheckChars())
            End Get
        End Property


        ''' <summary>
        ''' Gets the copyright text.
        ''' </summary>
        Friend ReadOnly Property CopyrightText() As String
            Get
                If Not MAKE_TRIAL_VERSION Then
                    Return ""
                End If

                If Me._trialExpired Then
                    Return ""
                End If
                Return ""
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the barcode data.
        ''' </summary>
        <RefreshProperties(RefreshProperties.All), Category("Data"), _
            Description("Specifies the barcode data."), Bindable(True)> _
        Public Property Data() As String
            Get
                Return Barcode.SafeStringFromArray(Me._acOrigData)
            End Get
            Set(ByVal Value As String)
                Me.SetData(Barcode.SafeArrayFromString(Value))
            End Set
        End Property


        ''' <summary>
        ''' Indicates whether the barcode data is valid.
        ''' </summary>
        <Browsable(True), Description("Indicates whether the barcode data is valid."), _
            Category("Data")> _
        Public ReadOnly Property DataInvalid() As Boolean
            Get
                Return Me._bDataInvalid
            End Get
        End Property


        ''' <summary>
        ''' Indicates the default barcode caption.
        ''' </summary>
        <Description("Indicates the default barcode caption."), Browsable(False), _
            Category("Data")> _
        Public ReadOnly Property DefaultCaption() As String
            Get
                Return Barcode.SafeStringFromArray(Me.GetDefaultCaption(Me.DrawFlagsFromProperties))
            End Get
        End Property 'DefaultCaption


        ''' <summary>
        ''' Indicates the default draw flags.
        ''' </summary>
        <Browsable(False), Category("Appearance"), _
            Description("Indicates the default draw flags.")> _
        Public ReadOnly Property DefaultDrawFlags() As BarcodeDrawFlags
            Get
                Return GetBarcodeDefaultDrawFlags(Me._type)
            End Get
        End Property 'DefaultDrawFlags


        ''' <summary>
        ''' Indicates the draw flags corresponding to the current values 
        ''' of the barcode properties.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <Browsable(False), Category("Appearance"), _
            Description("Indicates the draw flags corresponding to the current values " & _
             "of the barcode properties.")> _
        Public Overridable ReadOnly Property DrawFlagsFromProperties() As BarcodeDrawFlags
            Get
                ' Each property maps to one bit of its group, so SetPropertiesFromDrawFlags can
                ' read the result back.
                Dim drawFlags As BarcodeDrawFlags = CType(0, BarcodeDrawFlags)

                ' main text position flags
                If Me._textAlignment = BarcodeTextPosition.Above Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.MainTextAtTop
                ElseIf Me._textAlignment = BarcodeTextPosition.Below Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.MainTextAtBottom
                ElseIf Me._textAlignment = BarcodeTextPosition.NotShown Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.HideMainText
                End If

                ' add-on text position
                If Me._addOnTextAlignment = BarcodeTextPosition.Above Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.AddOnTextAtTop
                ElseIf Me._addOnTextAlignment = BarcodeTextPosition.Below Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.AddOnTextAtBottom
                ElseIf Me._addOnTextAlignment = BarcodeTextPosition.NotShown Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.HideAddOnText
                End If

                ' stretch text
                If Not Me._stretchText Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.NoStretchText
                End If

                ' horz alignment
                If Me._horzAlignment = BarcodeHorizontalAlignment.Left Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.Left
                ElseIf Me._horzAlignment = BarcodeHorizontalAlignment.Center Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.Center
                ElseIf Me._horzAlignment = BarcodeHorizontalAlignment.Right Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.Right
                End If

                ' vert alignment
                If Me._vertAlignment = BarcodeVerticalAlignment.Top Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.Top
                ElseIf Me._vertAlignment = BarcodeVerticalAlignment.Middle Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.Middle
                ElseIf Me._vertAlignment = BarcodeVerticalAlignment.Bottom Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.Bottom
                End If

                ' uni bar height
                If Me._uniBarHeight Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.UniBarHeight
                End If

                ' show code 39 startstop
                If Me._showCode39StartStop Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.ShowCode39StartStop
                End If

                ' upc small font
                If Not Me._upcSmallFont Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.NoUpcSmallFont
                End If

                ' retain aspect ratio
                If Me._retainAspectRatio Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.RetainAspectRatio
                End If

                ' pixel aligned
                If Not Me._pixelAligned Then
                    drawFlags = drawFlags Or BarcodeDrawFlags.NotPixelAligned
                End If

                ' invalid data
                If (Me._bDataInvalid OrElse Me._bAddOnDataInvalid) AndAlso _
                    Me._invalidDataAction = InvalidDataAction.DrawBackgroundOnly Then
                    ' DrawBackgroundOnly returns before the text-only check, so the two
                    ' invalid-data actions never combine.
                    Return drawFlags Or BarcodeDrawFlags.DrawBackgroundOnly
                End If

                ' invalid data
                If (Me._bDataInvalid OrElse Me._bAddOnDataInvalid) AndAlso _
                    Me._invalidDataAction = InvalidDataAction.DisplayTextOnly Then
                    ' DisplayInvalid adds no flag here. Draw supplies its message through
                    ' GetProblemText.
                    drawFlags = drawFlags Or BarcodeDrawFlags.DrawTextOnly
                End If

                Return drawFlags
            End Get
        End Property 'DrawFlagsFromProperties


        ''' <summary>
        ''' Indicates the default draw flags mask.
        ''' </summary>
        <Description("Indicates the default draw flags mask."), Browsable(False), _
            Category("Appearance")> _
        Public ReadOnly Property DrawFlagsMask() As BarcodeDrawFlags
            Get
                Return GetBarcodeDrawFlagsMask(Me._type)
            End Get
        End Property 'DrawFlagsMask


        ''' <summary>
        ''' Gets or sets the font used to draw the barcode caption.
        ''' </summary>
        <Category("Appearance"), DefaultValue("Arial; 9pt"), _
            Description("Specifies the font to use to draw the barcode caption.")> _
        Public Property Font() As Font
            Get
                Return Me._font
            End Get
            Set(ByVal Value As Font)
                ' Nothing is ignored and raises no event, so the font is never Nothing.
                If Not Value Is Nothing Then
                    Me._font = Value
                    Me.OnBarcodeChanged(EventArgs.Empty)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the foreground color of the barcode image.
        ''' </summary>
        <Category("Appearance"), DefaultValue("Black"), _
            Description("Specifies the color of the barcode bars and caption(s).")> _
        Public Property ForeColor() As Color
            Get
                Return Me._clrFore
            End Get
            Set(ByVal Value As Color)
                Me._clrFore = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets the full barcode data including any check character(s).
        ''' </summary>
        <Browsable(False), _
            Description("Indicates the complete barcode data including any check character(s)."), _
            Category("Data")> _
        Public ReadOnly Property FullData() As String
            Get
                Return Barcode.SafeStringFromArray(Me._symbol.GetText(False))
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the horizontal alignment of the barcode image.
        ''' </summary>
        <Description("Specifies the horizontal alignment of the barcode image within " & _
            "the target rectangle."), Category("Appearance"), _
            DefaultValue(BarcodeHorizontalAlignment.Left)> _
        Public Property HorizontalAlignment() As BarcodeHorizontalAlignment
            Get
                Return Me._horzAlignment
            End Get
            Set(ByVal Value As BarcodeHorizontalAlignment)
                Me._horzAlignment = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the inter-character extension (spacing) to be used 
        ''' by barcodes that allow inter-character spacing.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), _
        Description("Specifies the inter-character spacing that applies to " & _
        "certain barcode types."), _
        Category("Barcode"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public Property InterCharSpace() As Integer ' in modules
            Get
                ' Measured in modules and stored on the symbol, so after a type change the value
                ' comes from the new symbol.
                Return Me._symbol.GetInterCharExt()
            End Get
            Set(ByVal Value As Integer) ' in modules
                Me._symbol.SetInterCharExt(Value)
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the action to take when the barcode data is invalid.
        ''' </summary>
        <DefaultValue(InvalidDataAction.DisplayInvalid), Category("Action"), _
            Description("Specifies the action to take when the barcode data is invalid.")> _
        Public Property InvalidDataAction() As InvalidDataAction
            Get
                Return Me._invalidDataAction
            End Get
            Set(ByVal Value As InvalidDataAction)
                ' assume user knows what he/she is doing. don't verify that
                ' the given enum value is correct
                Me._invalidDataAction = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Specifies by how much to adjust the top text lower.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), _
        Category("Appearance"), _
        Description("Specifies by how much to adjust the top caption lower.")> _
        Public Property LowerTopTextBy() As Single
            Get
                Return Me._lowerTopTextBy
            End Get
            Set(ByVal Value As Single)
                Me._lowerTopTextBy = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Indicates the number of modules (shortest bar or space) making up 
        ''' the whole barcode.
        ''' </summary>
        <Description("Indicates the number of modules making up the barcode, " & _
            "a module being the thinnest bar or space width."), Category("Barcode")> _
        Public ReadOnly Property ModuleCount() As Integer
            Get
                Return Me._symbol.GetModuleNum()
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets the orientation of the barcode image.
        ''' </summary>
        <DefaultValue(BarcodeOrientation.BottomFacing), Category("Appearance"), _
        Description("Specifies the orientation of the barcode image.")> _
        Public Property Orientation() As BarcodeOrientation
            Get
                Return Me._orientation
            End Get
            Set(ByVal Value As BarcodeOrientation)
                Me._orientation = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets whether to ensure the bars/spaces of the same width 
        ''' are all rendered with the same number of pixels (if false, the 
        ''' barcode may use fractional pixels which will result in different
        ''' drawing mode for adjacent bars).
        ''' </summary>
        <Description("Specifies whether to ensure the bars/spaces " & _
            "of the same width are all rendered with the same number of pixels."), _
            DefaultValue(True), Category("Barcode")> _
        Public Property PixelAligned() As Boolean
            Get
                Return Me._pixelAligned
            End Get
            Set(ByVal Value As Boolean)
                Me._pixelAligned = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property 'PixelAligned


        ''' <summary>
        ''' These are the bits that DrawFlagsFromProperties controls. The Draw overloads that take
        ''' extraFlags clear these bits from the caller's flags, so alignment, caption position and
        ''' similar settings come only from the properties. Other bits such as WidthPerModule,
        ''' DrawTextOnly and NoRestoreGraphicsState pass through. Example: Center passed in
        ''' extraFlags is ignored while HorizontalAlignment is Left.
        ''' </summary>
        Friend Shared ReadOnly Property PropertyDrawFlagsMask() As BarcodeDrawFlags
            Get
                Dim flagsMask As BarcodeDrawFlags = _
                   BarcodeDrawFlags.AddOnTextAtBottom Or _
                   BarcodeDrawFlags.AddOnTextAtTop Or _
                   BarcodeDrawFlags.Bottom Or _
                   BarcodeDrawFlags.Center Or _
                   BarcodeDrawFlags.HideAddOnText Or _
                   BarcodeDrawFlags.HideMainText Or _
                   BarcodeDrawFlags.Left Or _
                   BarcodeDrawFlags.MainTextAtBottom Or _
                   BarcodeDrawFlags.MainTextAtTop Or _
                   BarcodeDrawFlags.Middle Or _
                   BarcodeDrawFlags.NoStretchText Or _
                   BarcodeDrawFlags.NotPixelAligned Or _
                   BarcodeDrawFlags.NoUpcSmallFont Or _
                   BarcodeDrawFlags.RetainAspectRatio Or _
                   BarcodeDrawFlags.Right Or _
                   BarcodeDrawFlags.ShowCode39StartStop Or _
                   BarcodeDrawFlags.Top Or _
                   BarcodeDrawFlags.UniBarHeight

                Return flagsMask
            End Get
        End Property 'PropertyDrawFlagsMask


        ''' <summary>
        ''' Specifies by how much to adjust the bottom text higher.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), _
        Category("Appearance"), _
        Description("Specifies by how much to adjust the bottom caption higher.")> _
        Public Property RaiseBottomTextBy() As Single
            Get
                Return Me._raiseBottomTextBy
            End Get
            Set(ByVal Value As Single)
                Me._raiseBottomTextBy = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets whether to adjust proportionally the barcode height 
        ''' when the barcode width is changed due to pixel alignment.
        ''' </summary>
        <Description("Specifies whether to adjust proportionally the barcode " & _
            "height when the barcode width is changed due to pixel alignment."), _
            Category("Appearance"), DefaultValue(False)> _
        Public Property RetainAspectRatio() As Boolean
            Get
                Return Me._retainAspectRatio
            End Get
            Set(ByVal Value As Boolean)
                Me._retainAspectRatio = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets whether to use an asterisk to start and end the caption
        ''' of a code 39 barcode.
        ''' </summary>
        <Category("Appearance"), DefaultValue(True), _
            Description("Specifies whether to use a ""*"" to start and end the " & _
            "caption of a Code 39 barcode.")> _
        Public Property ShowCode39StartStop() As Boolean
            Get
                Return Me._showCode39StartStop
            End Get
            Set(ByVal Value As Boolean)
                Me._showCode39StartStop = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets whether to stretch the text to fill the barcode width.
        ''' </summary>
        <DefaultValue(True), _
            Description("Specifies whether to stretch the barcode caption to fit " & _
            "the full width of the barcode."), Category("Appearance")> _
        Public Property StretchText() As Boolean
            Get
                Return Me._stretchText
            End Get
            Set(ByVal Value As Boolean)
                Me._stretchText = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the position of the barcode caption.
        ''' </summary>
        <Category("Appearance"), Description("Specifies the position of the barcode caption."), _
        DefaultValue(BarcodeTextPosition.Below)> _
        Public Property TextPosition() As BarcodeTextPosition
            Get
                Return Me._textAlignment
            End Get
            Set(ByVal Value As BarcodeTextPosition)
                Me._textAlignment = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Indicates whether the trial period is over.
        ''' </summary>
        <Browsable(False), Category("Barcode"), _
            EditorBrowsable(EditorBrowsableState.Never), _
            Description("Indicates whether the trial period has expired.")> _
        Public ReadOnly Property TrialExpired() As Boolean
            Get
                ' Reads the clock on each call and updates _trialExpired as a side effect.
                Return Me.TestExpire()
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets whether to use a single bar length to draw both 
        ''' the long and short bars.
        ''' </summary>
        <DefaultValue(False), Category("Appearance"), _
            Description("Specifies whether to use a single bar length to " & _
            "draw both the long and short bars.")> _
        Public Property UniBarHeight() As Boolean
            Get
                Return Me._uniBarHeight
            End Get
            Set(ByVal Value As Boolean)
                Me._uniBarHeight = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets whether to use a smaller font to draw the first and last 
        ''' char of an UPC barcode.
        ''' </summary>
        <Category("Appearance"), DefaultValue(True), _
            Description("Specifies whether to use a smaller font to draw the " & _
            "first and last characters of a UPC barcode caption.")> _
        Public Property UpcSmallFont() As Boolean
            Get
                Return Me._upcSmallFont
            End Get
            Set(ByVal Value As Boolean)
                Me._upcSmallFont = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the vertical alignment of the barcode image.
        ''' </summary>
        <Description("Specifies the vertical alignment of the barcode image " & _
            "within the target rectangle."), DefaultValue(BarcodeVerticalAlignment.Top), _
            Category("Appearance")> _
        Public Property VerticalAlignment() As BarcodeVerticalAlignment
            Get
                Return Me._vertAlignment
            End Get
            Set(ByVal Value As BarcodeVerticalAlignment)
                Me._vertAlignment = Value
                Me.OnBarcodeChanged(EventArgs.Empty)
            End Set
        End Property


#End Region ' Main Barcode Properties

    End Class 'Barcode

End Namespace 'MimeVex.Web.UI.Barcodes

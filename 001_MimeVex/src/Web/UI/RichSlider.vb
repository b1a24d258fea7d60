Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI

    ''' <summary>
    ''' How the thumb lines up with the point of the track that stands for the value: Inside keeps
    ''' the whole thumb on the track, Center centres the thumb on the point.
    ''' </summary>
    Public Enum SliderWidthAlignment
        Inside
        Center
    End Enum

    ''' <summary>
    ''' A slider between StartValue and EndValue. The markup comes from the renderer that
    ''' RendererFactory picks for the browser; the value travels in a hidden input named UniqueID.
    ''' </summary>
    <Designer(GetType(Design.RichSliderDesigner)), DefaultProperty("Value"), DefaultEvent("ValueChanged"), _
     ToolboxData("<{0}:RichSlider runat=server></{0}:RichSlider>")> _
    Public Class RichSlider
        Inherits WebControl
        Implements IPostBackDataHandler

        ''' <summary>
        ''' Holds the value label's font and colour. ValueLabelFont and ValueLabelForeColor read and
        ''' write this style rather than ViewState.
        ''' </summary>
        Private ReadOnly _valueLabelStyle As New Style()

        ''' <summary>
        ''' Raised through RaisePostDataChangedEvent after a postback has changed Value.
        ''' </summary>
        Public Event ValueChanged As EventHandler

        ''' <summary>
        ''' Shared ViewState reader for the properties below. An unset key returns defaultValue, so
        ''' a new slider reads StartValue 0, EndValue 100 and steps of 1 and 10. A stored value is
        ''' converted back with CType.
        ''' </summary>
        Private Function GetValue(Of T)(ByVal key As String, ByVal defaultValue As T) As T
            Dim o As Object = ViewState(key)
            If o Is Nothing Then Return defaultValue
            Return CType(o, T)
        End Function

        <Category("Behavior"), DefaultValue(GetType(Decimal), "0")> _
        Public Property StartValue() As Decimal
            Get
                Return GetValue("StartValue", 0D)
            End Get
            Set(ByVal value As Decimal)
                ' Setting a bound checks nothing. ValidateProperties requires EndValue to be
                ' strictly greater than StartValue, but only at PreRender.
                ViewState("StartValue") = value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(GetType(Decimal), "100")> _
        Public Property EndValue() As Decimal
            Get
                Return GetValue("EndValue", 100D)
            End Get
            Set(ByVal value As Decimal)
                ViewState("EndValue") = value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(GetType(Decimal), "0"), Bindable(True)> _
        Public Property Value() As Decimal
            Get
                ' Value is not checked against the range when it is set. ValidateProperties checks
                ' it at PreRender, and LoadPostData clamps posted values into the range.
                Return GetValue("Value", 0D)
            End Get
            Set(ByVal value As Decimal)
                ViewState("Value") = value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(GetType(Decimal), "1")> _
        Public Property SliderStepSmall() As Decimal
            Get
                ' Both steps must be greater than zero, or ValidateProperties throws at PreRender;
                ' the defaults are 1 for the small step and 10 for the large one.
                Return GetValue("SliderStepSmall", 1D)
            End Get
            Set(ByVal value As Decimal)
                ViewState("SliderStepSmall") = value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(GetType(Decimal), "10")> _
        Public Property SliderStepLarge() As Decimal
            Get
                Return GetValue("SliderStepLarge", 10D)
            End Get
            Set(ByVal value As Decimal)
                ViewState("SliderStepLarge") = value
            End Set
        End Property

        ''' <summary>The steps the value snaps to while dragging; 0 lets it move freely.</summary>
        <Category("Behavior"), DefaultValue(GetType(Decimal), "0")> _
        Public Property SliderLimit() As Decimal
            Get
                Return GetValue("SliderLimit", 0D)
            End Get
            Set(ByVal value As Decimal)
                ViewState("SliderLimit") = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(GetType(SliderOientation), "Horizontal")> _
        Public Property Orientation() As SliderOientation
            Get
                Return GetValue("Orientation", SliderOientation.Horizontal)
            End Get
            Set(ByVal value As SliderOientation)
                ViewState("Orientation") = value
            End Set
        End Property

        <Category("Appearance"), DefaultValue(GetType(SliderWidthAlignment), "Inside")> _
        Public Property SliderWidthAlignment() As SliderWidthAlignment
            Get
                ' The enum is qualified with its namespace because, inside this class, the bare
                ' name SliderWidthAlignment means this property.
                Return GetValue("SliderWidthAlignment", UI.SliderWidthAlignment.Inside)
            End Get
            Set(ByVal value As SliderWidthAlignment)
                ViewState("SliderWidthAlignment") = value
            End Set
        End Property

        <Category("Value label"), DefaultValue(GetType(SliderValueLabelPosition), "Top")> _
        Public Property ValueLabelPosition() As SliderValueLabelPosition
            Get
                Return GetValue("ValueLabelPosition", SliderValueLabelPosition.Top)
            End Get
            Set(ByVal value As SliderValueLabelPosition)
                ViewState("ValueLabelPosition") = value
            End Set
        End Property

        <Category("Value label"), DefaultValue(True)> _
        Public Property ValueLabelIsEnabled() As Boolean
            Get
                Return GetValue("ValueLabelIsEnabled", True)
            End Get
            Set(ByVal value As Boolean)
                ViewState("ValueLabelIsEnabled") = value
            End Set
        End Property

        <Category("Value label"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), NotifyParentProperty(True)> _
        Public ReadOnly Property ValueLabelFont() As FontInfo
            Get
                ' Returns the style's FontInfo object itself, so setting a sub-property such as
                ' ValueLabelFont.Bold changes the label style in place. The designer attributes
                ' serialize those sub-properties as content.
                Return _valueLabelStyle.Font
            End Get
        End Property

        <Category("Value label"), TypeConverter(GetType(WebColorConverter)), DefaultValue(GetType(Color), "")> _
        Public Property ValueLabelForeColor() As Color
            Get
                ' Color.Empty until a colour is set, which matches the empty DefaultValue.
                Return _valueLabelStyle.ForeColor
            End Get
            Set(ByVal value As Color)
                _valueLabelStyle.ForeColor = value
            End Set
        End Property

        <Category("Behavior"), DefaultValue(False)> _
        Public Property AutoPostBack() As Boolean
            Get
                Return GetValue("AutoPostBack", False)
            End Get
            Set(ByVal value As Boolean)
                ViewState("AutoPostBack") = value
            End Set
        End Property

        Private Function GetString(ByVal key As String) As String
            ' Text properties that were never set read as String.Empty, never as Nothing.
            Return GetValue(key, String.Empty)
        End Function

        Private Sub SetString(ByVal key As String, ByVal value As String)
            ' Nothing is stored as String.Empty, which together with GetString means the text
            ' getters never return Nothing.
            ViewState(key) = If(value, String.Empty)
        End Sub

        <Category("Appearance"), DefaultValue("")> _
        Public Property StartLabel() As String
            Get
                Return GetString("StartLabel")
            End Get
            Set(ByVal value As String)
                SetString("StartLabel", value)
            End Set
        End Property

        <Category("Appearance"), DefaultValue("")> _
        Public Property EndLabel() As String
            Get
                Return GetString("EndLabel")
            End Get
            Set(ByVal value As String)
                SetString("EndLabel", value)
            End Set
        End Property

        ''' <summary>Application-relative path of a skin file, e.g. "~/skins/blue.xml".</summary>
        <Category("Appearance"), DefaultValue("")> _
        Public Property Skin() As String
            Get
                Return GetString("Skin")
            End Get
            Set(ByVal value As String)
                SetString("Skin", value)
            End Set
        End Property

        <Category("Images"), DefaultValue(""), Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property StartImageUrl() As String
            Get
                Return GetString("StartImageUrl")
            End Get
            Set(ByVal value As String)
                SetString("StartImageUrl", value)
            End Set
        End Property

        <Category("Images"), DefaultValue(""), Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property EndImageUrl() As String
            Get
                Return GetString("EndImageUrl")
            End Get
            Set(ByVal value As String)
                SetString("EndImageUrl", value)
            End Set
        End Property

        <Category("Images"), DefaultValue(""), Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property SliderImageUrl() As String
            Get
                Return GetString("SliderImageUrl")
            End Get
            Set(ByVal value As String)
                SetString("SliderImageUrl", value)
            End Set
        End Property

        <Category("Images"), DefaultValue(""), Editor(GetType(System.Web.UI.Design.ImageUrlEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property TrackImageUrl() As String
            Get
                Return GetString("TrackImageUrl")
            End Get
            Set(ByVal value As String)
                SetString("TrackImageUrl", value)
            End Set
        End Property

        <Category("Images"), DefaultValue("")> _
        Public Property StartImageCss() As String
            Get
                Return GetString("StartImageCss")
            End Get
            Set(ByVal value As String)
                SetString("StartImageCss", value)
            End Set
        End Property

        <Category("Images"), DefaultValue("")> _
        Public Property EndImageCss() As String
            Get
                Return GetString("EndImageCss")
            End Get
            Set(ByVal value As String)
                SetString("EndImageCss", value)
            End Set
        End Property

        Private Function GetUnit(ByVal key As String) As Unit
            ' Size properties that were never set read as Unit.Empty, meaning no size was given.
            Return GetValue(key, Unit.Empty)
        End Function

        <Category("Images"), DefaultValue(GetType(Unit), "")> _
        Public Property StartImageWidth() As Unit
            Get
                Return GetUnit("StartImageWidth")
            End Get
            Set(ByVal value As Unit)
                ViewState("StartImageWidth") = value
            End Set
        End Property

        <Category("Images"), DefaultValue(GetType(Unit), "")> _
        Public Property StartImageHeight() As Unit
            Get
                Return GetUnit("StartImageHeight")
            End Get
            Set(ByVal value As Unit)
                ViewState("StartImageHeight") = value
            End Set
        End Property

        <Category("Images"), DefaultValue(GetType(Unit), "")> _
        Public Property EndImageWidth() As Unit
            Get
                Return GetUnit("EndImageWidth")
            End Get
            Set(ByVal value As Unit)
                ViewState("EndImageWidth") = value
            End Set
        End Property

        <Category("Images"), DefaultValue(GetType(Unit), "")> _
        Public Property EndImageHeight() As Unit
            Get
                Return GetUnit("EndImageHeight")
            End Get
            Set(ByVal value As Unit)
                ViewState("EndImageHeight") = value
            End Set
        End Property

        <Category("Images"), DefaultValue(GetType(Unit), "")> _
        Public Property SliderImageWidth() As Unit
            Get
                Return GetUnit("SliderImageWidth")
            End Get
            Set(ByVal value As Unit)
                ViewState("SliderImageWidth") = value
            End Set
        End Property

        <Category("Images"), DefaultValue(GetType(Unit), "")> _
        Public Property SliderImageHeight() As Unit
            Get
                Return GetUnit("SliderImageHeight")
            End Get
            Set(ByVal value As Unit)
                ViewState("SliderImageHeight") = value
            End Set
        End Property

        <Category("Layout"), DefaultValue(GetType(Unit), "")> _
        Public Property LabelSpacing() As Unit
            Get
                Return GetUnit("LabelSpacing")
            End Get
            Set(ByVal value As Unit)
                ViewState("LabelSpacing") = value
            End Set
        End Property

        ''' <summary>The thickness of the track.</summary>
        <Category("Layout"), DefaultValue(GetType(Unit), "")> _
        Public Property TrackWidth() As Unit
            Get
                Return GetUnit("TrackWidth")
            End Get
            Set(ByVal value As Unit)
                ViewState("TrackWidth") = value
            End Set
        End Property

        ''' <summary>
        ''' Throws a RichSliderException for a range that is empty, a value outside it or a step
        ''' that is not positive. Nothing is accepted.
        ''' </summary>
        Public Shared Sub ValidateProperties(ByVal slider As RichSlider)
            ' The checks run in this order and the first failure throws. With StartValue 0 and
            ' EndValue 0, the first check fails because the range must not be empty. With a range
            ' of 0..100 and Value 150, the second check fails. With SliderStepSmall 0, the third
            ' check fails.
            If slider Is Nothing Then Return
            If slider.EndValue <= slider.StartValue Then
                Throw New RichSliderException("EndValue must be greater than StartValue.")
            End If
            ' The bounds are inclusive, so with a range of 0..100 a Value of 0 or 100 passes.
            If slider.Value < slider.StartValue OrElse slider.Value > slider.EndValue Then
                Throw New RichSliderException("Value must lie between StartValue and EndValue.")
            End If
            If slider.SliderStepSmall <= 0 OrElse slider.SliderStepLarge <= 0 Then
                Throw New RichSliderException("SliderStepSmall and SliderStepLarge must be greater than zero.")
            End If
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            ' Base PreRender runs first and validation second, so an invalid setup throws before
            ' any client script is registered.
            MyBase.OnPreRender(e)
            ValidateProperties(Me)
            ' A renderer chosen for the current browser registers its scripts here, ahead of
            ' Render. Render asks the factory again for a renderer of its own.
            Renderers.RendererFactory.Create(Me).RegisterClientScripts()
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' MyBase.Render is not called, so all of the markup, including the outer element,
            ' comes from the renderer.
            Renderers.RendererFactory.Create(Me).Render(writer)
        End Sub

        ''' <summary>
        ''' The hidden input posts the value in the invariant culture; the select fallback posts
        ''' the option text. The value is kept inside the range.
        ''' </summary>
        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String = postCollection(postDataKey)
            Dim newValue As Decimal
            ' If no field was posted under this control's key, nothing changed.
            If posted Is Nothing Then Return False
            ' The invariant culture is tried first because the hidden input posts in that format.
            ' The current culture is the second try, for option text from the select fallback.
            ' Text that neither culture can parse is ignored.
            If Not Decimal.TryParse(posted, NumberStyles.Number, CultureInfo.InvariantCulture, newValue) AndAlso _
               Not Decimal.TryParse(posted, NumberStyles.Number, CultureInfo.CurrentCulture, newValue) Then
                Return False
            End If
            ' The value is clamped into the range before it is compared. With a range of 0..100,
            ' "130" becomes 100 and "-5" becomes 0.
            newValue = Math.Min(Math.Max(newValue, StartValue), EndValue)
            ' An unchanged value returns False, so ValueChanged is not raised when the clamped
            ' value equals the current one, for example when 130 is posted while Value is already
            ' 100.
            If newValue = Value Then Return False
            Value = newValue
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            ' The page calls this only after LoadPostData has returned True.
            OnValueChanged(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Overrides have to call this base method, or ValueChanged handlers do not run.
        ''' </summary>
        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub
    End Class
End Namespace

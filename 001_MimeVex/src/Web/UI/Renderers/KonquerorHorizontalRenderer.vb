' Renders a horizontal RichSlider as an HTML table: label cells on the left and right, and between
' them a track div that holds the start, slider and end images. The renderer shares
' _sliderControl, _appliedOrientation and _skin with its base renderer. RenderTrack drives the
' inner rendering and calls RenderStartImage, RenderSliderImage and RenderEndImage in that order
' inside the div. Each image's src, width and height come from the control's own property when it
' is set; otherwise they come from the applied skin orientation, and if neither is set the
' attribute is omitted. Element ids are all built from ClientID, so several sliders can share a
' page.
Imports System.Web.UI
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Text
Imports MimeVex.Web.UI.Util

Namespace Web.UI.Renderers

    Friend Class KonquerorHorizontalRenderer : Inherits HorizontalRenderer

        Public Sub New(ByVal sliderControl As RichSlider)
            MyBase.New(sliderControl)
        End Sub

        ''' <summary>
        ''' Adds one quoted ClientID entry per slider to the page-wide RichSliders array, and
        ''' declares a global "&lt;ClientID&gt;_ch" array. The startup script is keyed per control,
        ''' so registering twice for the same slider emits it once.
        ''' </summary>
        Friend Overrides Sub RegisterClientScripts()
            ResourceHelper.RegisterClientScript(GetType(RichSlider), _sliderControl.Page, ResourceJavaScript.Konqueror)
            _sliderControl.Page.RegisterArrayDeclaration("RichSliders", String.Format("'{0}'", _sliderControl.ClientID))
            _sliderControl.Page.RegisterStartupScript(_sliderControl.ClientID & "_eventHandler", "<script>var " & _sliderControl.ClientID & "_ch = new Array(); </script>")
        End Sub

        ''' <summary>
        ''' Each attribute picks the control value first and the orientation value second. For
        ''' example, an empty EndImageUrl with an orientation URL of "end.gif" yields src resolved
        ''' from "end.gif". With no orientation applied, only the control values are used.
        ''' </summary>
        Protected Overrides Sub RenderEndImage(ByVal writer As System.Web.UI.HtmlTextWriter)
            If (_sliderControl.EndImageUrl.Length > 0) Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_sliderControl.EndImageUrl))
            ElseIf (Not (_appliedOrientation) Is Nothing AndAlso _appliedOrientation.EndImage.Url.Length > 0) Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_appliedOrientation.EndImage.Url))
            End If
            If (_sliderControl.EndImageWidth <> Unit.Empty) Then
                writer.AddAttribute("width", _sliderControl.EndImageWidth.ToString)
            ElseIf (Not (_appliedOrientation) Is Nothing AndAlso _appliedOrientation.EndImage.Width <> Unit.Empty) Then
                writer.AddAttribute("width", _appliedOrientation.EndImage.Width.ToString)
            End If

            If (_sliderControl.EndImageHeight <> Unit.Empty) Then
                writer.AddAttribute("height", _sliderControl.EndImageHeight.ToString)
            ElseIf (Not (_appliedOrientation) Is Nothing AndAlso _appliedOrientation.EndImage.Height <> Unit.Empty) Then
                writer.AddAttribute("height", _appliedOrientation.EndImage.Height.ToString)
            End If

            ' The CSS class comes only from the control and has no skin fallback.
            If (_sliderControl.EndImageCss.Length > 0) Then
                writer.AddAttribute("class", _sliderControl.EndImageCss)
            End If
            ' Absolute positioning is measured from the relatively positioned track div. The end
            ' image is pinned at its top-right corner. The start image has no left or top, so it
            ' stays at its normal position.
            writer.AddAttribute("style", "position:absolute;right:0;top:0;z-index:1;")
            ' AddAttribute only queues attributes for the next RenderBeginTag, so every attribute
            ' above must be added before this Img tag opens.
            writer.AddAttribute("id", _sliderControl.ClientID & "_endImage")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' When the value label is positioned Left, its cell is written before the start-label
        ''' cell, so it appears outermost.
        ''' </summary>
        Protected Overrides Sub RenderLeft(ByVal tw As System.Web.UI.HtmlTextWriter)
            If (_sliderControl.ValueLabelPosition = SliderValueLabelPosition.Left) Then
                tw.AddAttribute("valign", "middle")
                tw.AddAttribute("id", _sliderControl.ClientID & "_valueCell")
                tw.RenderBeginTag(HtmlTextWriterTag.Td)
                RenderValueLabel(tw)
                tw.RenderEndTag()
            End If
            tw.AddAttribute("valign", "middle")
            tw.AddAttribute("nowrap", "true")
            ' LabelSpacing is written through Unit.ToString, so a spacing of 5px becomes
            ' "padding:5px".
            tw.AddAttribute("style", "padding:" & _sliderControl.LabelSpacing.ToString)
            tw.AddAttribute("id", _sliderControl.ClientID & "_startLabelCell")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderStartLabel(tw)
            tw.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Mirrors RenderLeft: the end-label cell comes first, then the value cell if the position
        ''' is Right. Both methods use the id "_valueCell", but only one of them writes it because
        ''' the position has a single value.
        ''' </summary>
        Protected Overrides Sub RenderRight(ByVal tw As System.Web.UI.HtmlTextWriter)
            tw.AddAttribute("valign", "middle")
            tw.AddAttribute("align", "right")
            tw.AddAttribute("style", "padding:" & _sliderControl.LabelSpacing.ToString)
            tw.AddAttribute("id", _sliderControl.ClientID & "_endLabelCell")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderEndLabel(tw)
            tw.RenderEndTag()
            If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Right Then
                tw.AddAttribute("valign", "middle")
                tw.AddAttribute(HtmlTextWriterAttribute.Nowrap, "True")
                tw.AddAttribute("id", _sliderControl.ClientID & "_valueCell")
                tw.RenderBeginTag(HtmlTextWriterTag.Td)
                RenderValueLabel(tw)
                tw.RenderEndTag()
            End If

        End Sub

        ''' <summary>
        ''' Uses the same control-then-orientation fallback as RenderEndImage. It shares z-index 1
        ''' with the end image, so both sit above the track background.
        ''' </summary>
        Protected Overrides Sub RenderStartImage(ByVal writer As System.Web.UI.HtmlTextWriter)

            If (_sliderControl.StartImageUrl.Length > 0) Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_sliderControl.StartImageUrl))
            ElseIf (Not (_appliedOrientation) Is Nothing AndAlso _appliedOrientation.StartImage.Url.Length > 0) Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_appliedOrientation.StartImage.Url))
            End If

            If (_sliderControl.StartImageWidth <> Unit.Empty) Then
                writer.AddAttribute("width", _sliderControl.StartImageWidth.ToString)
            ElseIf (Not (_appliedOrientation) Is Nothing AndAlso _appliedOrientation.StartImage.Width <> Unit.Empty) Then
                writer.AddAttribute("width", _appliedOrientation.StartImage.Width.ToString)
            End If

            If (_sliderControl.StartImageHeight <> Unit.Empty) Then
                writer.AddAttribute("height", _sliderControl.StartImageHeight.ToString)
            ElseIf (Not (_appliedOrientation) Is Nothing AndAlso _appliedOrientation.StartImage.Height <> Unit.Empty) Then
                writer.AddAttribute("height", _appliedOrientation.StartImage.Height.ToString)
            End If

            If (_sliderControl.StartImageCss.Length > 0) Then
                writer.AddAttribute("class", _sliderControl.StartImageCss)
            End If
            writer.AddAttribute("style", "position:absolute;z-index:1;")
            writer.AddAttribute("id", _sliderControl.ClientID & "_startImage")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()

        End Sub

        ''' <summary>
        ''' Border settings go into an inline style string. The style attribute is added even when
        ''' no border property is set, in which case it is empty.
        ''' </summary>
        Protected Overrides Sub RenderTrack(ByVal tw As System.Web.UI.HtmlTextWriter)
            Dim sb As New StringBuilder

            If _sliderControl.BorderStyle <> BorderStyle.NotSet Then
                ' Enum.Format with "G" gives the member name, so BorderStyle.Solid becomes
                ' "border-style:Solid;".
                sb.AppendFormat("border-style:{0};", [Enum].Format(GetType(BorderStyle), _sliderControl.BorderStyle, "G"))
            End If

            If _sliderControl.BorderColor <> Color.Empty Then
                sb.AppendFormat("border-color:{0};", ColorTranslator.ToHtml(_sliderControl.BorderColor))
            End If

            If _sliderControl.BorderWidth <> Unit.Empty Then
                sb.AppendFormat("border-width:{0};", _sliderControl.BorderWidth.ToString)
            End If

            tw.AddAttribute("style", sb.ToString)

            ' The bgcolor attribute is skipped only for Color.Transparent.
            If _sliderControl.BackColor <> Color.Transparent Then
                tw.AddAttribute("bgcolor", ColorTranslator.ToHtml(_sliderControl.BackColor))
            End If
            tw.AddAttribute("align", "center")
            tw.AddAttribute("width", "100%")
            tw.AddAttribute("border", "0")
            tw.AddAttribute("cellpadding", "0")
            tw.AddAttribute("cellspacing", "0")
            tw.RenderBeginTag(HtmlTextWriterTag.Table)

            tw.RenderBeginTag(HtmlTextWriterTag.Tr)
            tw.AddAttribute("valign", "center")
            tw.AddAttribute("width", "100%")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)

            ' The div is written as raw markup rather than through RenderBeginTag. It is therefore
            ' closed with the literal "</div>" below, and the three RenderEndTag calls then close
            ' td, tr and table in that order.
            Dim sb1 As New StringBuilder
            sb1.Append("<div align='center' ")
            sb1.AppendFormat(" id= '{0}_div' ", _sliderControl.ClientID)
            sb1.Append(" style=""")
            If (_sliderControl.TrackImageUrl.Length > 0) Then
                sb1.AppendFormat("background-image:url('{0}')!important;", _sliderControl.ResolveUrl(_sliderControl.TrackImageUrl))
            ElseIf (Not (_skin) Is Nothing AndAlso _appliedOrientation.Track.ImageUrl.Length > 0) Then
                sb1.AppendFormat("background-image:url('{0}')!important;", _sliderControl.ResolveUrl(_appliedOrientation.Track.ImageUrl))
            End If
            If (_sliderControl.TrackWidth <> Unit.Empty) Then
                ' In this horizontal layout, TrackWidth sets the div's CSS height, meaning the
                ' track's thickness. For example, 10px gives "height:10px!important;".
                sb1.AppendFormat("height:{0}!important;", _sliderControl.TrackWidth)
            ElseIf (Not (_skin) Is Nothing AndAlso _appliedOrientation.Track.Width <> Unit.Empty) Then
                sb1.AppendFormat("height:{0}!important;", _appliedOrientation.Track.Width)
            End If
            ' position:relative makes this div the containing block for the absolutely positioned
            ' start and end images.
            sb1.Append("width:100%!important;position:relative!important;left:0;top:0;"">")
            tw.Write(sb1.ToString)
            ' This call order fixes the DOM order of the three images inside the div.
            RenderStartImage(tw)
            RenderSliderImage(tw)
            RenderEndImage(tw)
            tw.Write("</div>")
            tw.RenderEndTag()
            tw.RenderEndTag()
            tw.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Nothing is written when the value label is disabled. The value is formatted with the
        ''' invariant culture, so 2.5 always renders as "2.5", whatever the server culture.
        ''' </summary>
        Protected Overrides Sub RenderValueLabel(ByVal writer As System.Web.UI.HtmlTextWriter)
            If _sliderControl.ValueLabelIsEnabled Then
                writer.Write(String.Format("<span id='{0}_label' ", _sliderControl.ClientID))
                writer.Write(String.Format(" style='{0}' ", BuildLabelStyle(_sliderControl.ValueLabelFont, _sliderControl.ValueLabelForeColor)))
                writer.Write(">")
                writer.Write(_sliderControl.Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                writer.Write("</span>")
            End If
        End Sub

        ''' <summary>
        ''' This renderer always reports that it is not in design mode.
        ''' </summary>
        Public Overrides ReadOnly Property IsDesignMode() As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

End Namespace

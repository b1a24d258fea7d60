' Renders a vertical slider as HTML tables for the Konqueror script variant. The header row holds
' the end label and the footer row holds the start label, and a value label row is added above or
' below depending on ValueLabelPosition. The track cell contains a relatively positioned div
' holding the slider image and absolutely positioned start and end images. Image source, width,
' height and track settings come first from the slider's own properties, then from
' _appliedOrientation. Every element id is built from ClientID plus a suffix, so several sliders
' on one page get distinct ids.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.Renderers
    Friend Class KonquerorVerticalRenderer
        Inherits VerticalRenderer

        Sub New(ByVal sliderControl As RichSlider)
            MyBase.New(sliderControl)
        End Sub

        Friend Overrides Sub RegisterClientScripts()
            ' Registers the Konqueror script resource keyed by the RichSlider type.
            Util.ResourceHelper.RegisterClientScript(GetType(RichSlider), _sliderControl.Page, Web.UI.Util.ResourceJavaScript.Konqueror)
            ' Adds this slider's ClientID to the page-wide RichSliders array. For example, sliders
            ' "S1" and "S2" produce entries 'S1' and 'S2'.
            _sliderControl.Page.RegisterArrayDeclaration("RichSliders", String.Format("'{0}'", _sliderControl.ClientID))
            ' The key includes ClientID so each slider gets its own startup block. The block
            ' declares a global empty array named ClientID plus "_ch", for example S1_ch.
            _sliderControl.Page.RegisterStartupScript(_sliderControl.ClientID & "_eventHandler", "<script>var " & _sliderControl.ClientID & "_ch = new Array(); </script>")
        End Sub

        Protected Overrides Sub RenderEndImage(ByVal writer As System.Web.UI.HtmlTextWriter)
            ' Precedence: the slider's EndImageUrl wins, then the orientation's end image. If both
            ' are empty, no src attribute is written.
            If _sliderControl.EndImageUrl.Length > 0 Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_sliderControl.EndImageUrl))
            ElseIf (_appliedOrientation IsNot Nothing AndAlso _appliedOrientation.EndImage.Url.Length > 0) Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_appliedOrientation.EndImage.Url))
            End If
            ' Unit.Empty means unset. For example, EndImageWidth of Unit.Pixel(12) renders
            ' width="12px"; otherwise the orientation width is used, if any.
            If _sliderControl.EndImageWidth <> Unit.Empty Then
                writer.AddAttribute("width", _sliderControl.EndImageWidth.ToString())
            ElseIf (_appliedOrientation IsNot Nothing AndAlso _appliedOrientation.EndImage.Width <> Unit.Empty) Then
                writer.AddAttribute("width", _appliedOrientation.EndImage.Width.ToString())
            End If
            If _sliderControl.EndImageHeight <> Unit.Empty Then
                writer.AddAttribute("height", _sliderControl.EndImageHeight.ToString())
            ElseIf (_appliedOrientation IsNot Nothing AndAlso _appliedOrientation.EndImage.Height <> Unit.Empty) Then
                writer.AddAttribute("height", _appliedOrientation.EndImage.Height.ToString())
            End If
            If _sliderControl.EndImageCss.Length > 0 Then
                writer.AddAttribute("class", _sliderControl.EndImageCss)
            End If
            ' Absolute positioning at top:0 places the image against the top of the track div,
            ' whose position:relative makes it the containing block.
            writer.AddAttribute("style", "position:absolute;top:0;z-index:1;")
            writer.AddAttribute("id", _sliderControl.ClientID & "_endImage")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Emits a three-cell row with the start label, padded by LabelSpacing, in the middle cell.
        ''' The value row follows only when ValueLabelPosition is Bottom.
        ''' </summary>
        Protected Overrides Sub RenderFooter(ByVal tw As System.Web.UI.HtmlTextWriter)
            tw.RenderBeginTag(HtmlTextWriterTag.Tr)
            'empty cell
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            tw.RenderEndTag()
            'start Label 
            tw.AddAttribute("align", "center")
            ' LabelSpacing goes through Unit.ToString, so Unit.Pixel(4) gives "padding:4px".
            tw.AddAttribute("style", "padding:" & _sliderControl.LabelSpacing.ToString())
            tw.AddAttribute("id", _sliderControl.ClientID & "_startLabelCell")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderStartLabel(tw)
            tw.RenderEndTag()
            'empty cell
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            tw.RenderEndTag()
            tw.RenderEndTag()
            'value row
            If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Bottom Then
                ' Colspan 3 makes the value cell span the same three columns as the label row
                ' above it.
                tw.RenderBeginTag(HtmlTextWriterTag.Tr)
                tw.AddAttribute("align", "center")
                tw.AddAttribute("colspan", "3")
                tw.AddAttribute("id", _sliderControl.ClientID & "_valueCell")
                tw.RenderBeginTag(HtmlTextWriterTag.Td)
                RenderValueLabel(tw)
                tw.RenderEndTag()
                tw.RenderEndTag()
            End If
        End Sub

        ''' <summary>
        ''' Mirror of RenderFooter: the value row comes first when ValueLabelPosition is Top, then a
        ''' three-cell row with the end label in the middle.
        ''' </summary>
        Protected Overrides Sub RenderHeader(ByVal tw As System.Web.UI.HtmlTextWriter)
            'value row
            If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Top Then
                tw.RenderBeginTag(HtmlTextWriterTag.Tr)
                tw.AddAttribute("align", "center")
                tw.AddAttribute("colspan", "3")
                tw.AddAttribute("id", _sliderControl.ClientID & "_valueCell")
                tw.RenderBeginTag(HtmlTextWriterTag.Td)
                RenderValueLabel(tw)
                tw.RenderEndTag()
                tw.RenderEndTag()
            End If
            tw.RenderBeginTag(HtmlTextWriterTag.Tr)
            'empty cell
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            tw.RenderEndTag()
            'end Label 
            tw.AddAttribute("align", "center")
            tw.AddAttribute("style", "padding:" & _sliderControl.LabelSpacing.ToString())
            tw.AddAttribute("id", _sliderControl.ClientID & "_endLabelCell")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderEndLabel(tw)
            tw.RenderEndTag()
            'empty cell
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            tw.RenderEndTag()
            tw.RenderEndTag()
        End Sub

        Protected Overrides Sub RenderStartImage(ByVal writer As System.Web.UI.HtmlTextWriter)
            ' Same precedence as RenderEndImage: the slider's own StartImageUrl, then the
            ' orientation's start image, else no src.
            If _sliderControl.StartImageUrl.Length > 0 Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_sliderControl.StartImageUrl))
            ElseIf (_appliedOrientation IsNot Nothing AndAlso _appliedOrientation.StartImage.Url.Length > 0) Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_appliedOrientation.StartImage.Url))
            End If
            If _sliderControl.StartImageWidth <> Unit.Empty Then
                writer.AddAttribute("width", _sliderControl.StartImageWidth.ToString())
            ElseIf (_appliedOrientation IsNot Nothing AndAlso _appliedOrientation.StartImage.Width <> Unit.Empty) Then
                writer.AddAttribute("width", _appliedOrientation.StartImage.Width.ToString())
            End If
            If _sliderControl.StartImageHeight <> Unit.Empty Then
                writer.AddAttribute("height", _sliderControl.StartImageHeight.ToString())
            ElseIf (_appliedOrientation IsNot Nothing AndAlso _appliedOrientation.StartImage.Height <> Unit.Empty) Then
                writer.AddAttribute("height", _appliedOrientation.StartImage.Height.ToString())
            End If
            If _sliderControl.StartImageCss.Length > 0 Then
                writer.AddAttribute("class", _sliderControl.StartImageCss)
            End If
            writer.AddAttribute("style", "position:absolute;top:0;z-index:1;")
            writer.AddAttribute("id", _sliderControl.ClientID & "_startImage")
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Collects only the border settings that are set. For example, Solid, an unset color and
        ''' Unit.Pixel(1) give "border-style:Solid;border-width:1px;". Enum.Format with "G" yields
        ''' the member name.
        ''' </summary>
        Protected Overrides Sub RenderTrack(ByVal tw As System.Web.UI.HtmlTextWriter)
            Dim sb As New System.Text.StringBuilder
            If _sliderControl.BorderStyle <> BorderStyle.NotSet Then
                sb.AppendFormat("border-style:{0};", [Enum].Format(GetType(BorderStyle), _sliderControl.BorderStyle, "G"))
            End If
            If _sliderControl.BorderColor <> System.Drawing.Color.Empty Then
                sb.AppendFormat("border-color:{0};", System.Drawing.ColorTranslator.ToHtml(_sliderControl.BorderColor))
            End If
            If _sliderControl.BorderWidth <> Unit.Empty Then
                sb.AppendFormat("border-width:{0};", _sliderControl.BorderWidth.ToString())
            End If
            ' The style attribute is written even when the builder is empty.
            tw.AddAttribute("style", sb.ToString)
            ' bgcolor is left out only when BackColor is exactly Color.Transparent.
            If _sliderControl.BackColor <> System.Drawing.Color.Transparent Then
                tw.AddAttribute("bgcolor", System.Drawing.ColorTranslator.ToHtml(_sliderControl.BackColor))
            End If
            tw.AddAttribute("align", "center")
            tw.AddAttribute("height", "100%")
            tw.AddAttribute("border", "0")
            tw.AddAttribute("cellpadding", "0")
            tw.AddAttribute("cellspacing", "0")
            ' Opens table, row and cell in that order. The three RenderEndTag calls at the end
            ' close them in reverse.
            tw.RenderBeginTag(HtmlTextWriterTag.Table)
            tw.RenderBeginTag(HtmlTextWriterTag.Tr)
            tw.AddAttribute("align", "center")
            tw.AddAttribute("height", "100%")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)


            ' The div is written as raw text rather than through AddAttribute. Its !important
            ' declarations let the track image and width override matching CSS class rules.
            Dim sbDiv As New System.Text.StringBuilder
            sbDiv.Append("<div height='100%' align='center' ")
            sbDiv.AppendFormat(" id= '{0}_div' ", _sliderControl.ClientID)
            sbDiv.Append(" style=""")
            If _sliderControl.TrackImageUrl.Length > 0 Then
                sbDiv.AppendFormat("background-image:url('{0}')!important;", _sliderControl.ResolveUrl(_sliderControl.TrackImageUrl))
            ElseIf (_skin IsNot Nothing AndAlso _appliedOrientation.Track.ImageUrl.Length > 0) Then
                sbDiv.AppendFormat("background-image:url('{0}')!important;", _sliderControl.ResolveUrl(_appliedOrientation.Track.ImageUrl))
            End If
            If _sliderControl.TrackWidth <> Unit.Empty Then
                ' The Unit is formatted through its ToString, so Unit.Pixel(20) gives
                ' "width:20px!important;".
                sbDiv.AppendFormat("width:{0}!important;", _sliderControl.TrackWidth)
            ElseIf (_skin IsNot Nothing AndAlso _appliedOrientation.Track.Width <> Unit.Empty) Then
                sbDiv.AppendFormat("width:{0}!important;", _appliedOrientation.Track.Width)
            End If
            ' position:relative makes this div the anchor for the absolutely positioned start and
            ' end images written next.
            sbDiv.Append("height:100%;position:relative!important;"">")
            tw.Write(sbDiv.ToString)

            ' All three images are written inside the open div so they are positioned relative to
            ' the track.
            RenderSliderImage(tw)
            RenderStartImage(tw)
            RenderEndImage(tw)

            ' The raw closing div must come before the RenderEndTag calls so the tags stay
            ' properly nested.
            tw.Write("</div>")

            tw.RenderEndTag()
            tw.RenderEndTag()
            tw.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Writes nothing unless ValueLabelIsEnabled. Otherwise it writes a span with id ClientID
        ''' plus "_label", styled from the value label font and color.
        ''' </summary>
        Protected Overrides Sub RenderValueLabel(ByVal writer As System.Web.UI.HtmlTextWriter)
            If _sliderControl.ValueLabelIsEnabled = True Then
                writer.Write(String.Format("<span id='{0}_label' ", _sliderControl.ClientID))
                writer.Write(String.Format(" style='{0}' ", BuildLabelStyle(_sliderControl.ValueLabelFont, _sliderControl.ValueLabelForeColor)))
                writer.Write(">")
                ' Invariant culture keeps number formatting independent of the server's culture
                ' settings.
                writer.Write(_sliderControl.Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                writer.Write("</span>")
            End If
        End Sub
        ''' <summary>
        ''' False so shared base-class code treats this as live page rendering.
        ''' </summary>
        Public Overrides ReadOnly Property IsDesignMode() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace

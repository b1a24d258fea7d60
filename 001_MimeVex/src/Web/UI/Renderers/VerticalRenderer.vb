' Lays out a slider vertically as an HTML table. RenderContent fixes the order: table start,
' header rows, body row, footer rows, then the outer part and value text box, then the table end.
' The header puts the end label above the track and the footer puts the start label below it.
' ValueLabelPosition decides where the value label goes: a row above, the left or right cell
' beside the track, or a row below. The track is a nested table that stacks the start image, a div
' holding the slider image, and the end image from top to bottom.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI.Util

Namespace Web.UI.Renderers
''' <summary>
''' Shared vertical layout; concrete subclasses such as MozillaVerticalRenderer supply the client
''' script registration.
''' </summary>
Friend MustInherit Class VerticalRenderer
    Inherits RichSliderRenderer

    Public Sub New(ByVal sliderControl As RichSlider)
        MyBase.New(sliderControl)
    End Sub

    Public Sub New(ByVal sliderControl As RichSlider, ByVal useSkin As Boolean)
        MyBase.New(sliderControl, useSkin)
    End Sub

    ''' <summary>
    ''' Emits one three-cell row with the track in the middle. Each side cell gets the value label
    ''' only when the position matches, and a line break in either case.
    ''' </summary>
    Protected Overridable Sub RenderBody(ByVal tw As System.Web.UI.HtmlTextWriter)
        tw.RenderBeginTag(HtmlTextWriterTag.Tr)

        ' AddAttribute only queues attributes for the next RenderBeginTag, so each attribute call
        ' must come directly before the tag it belongs to.
        tw.AddAttribute("align", "center")
        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Left Then
            RenderValueLabel(tw)
        End If
        tw.RenderBeginTag(HtmlTextWriterTag.Br)
        tw.RenderEndTag()
        tw.RenderEndTag()

        tw.AddAttribute("align", "center")
        ' Height 100% lets the track cell stretch with the row.
        tw.AddAttribute("height", "100%")
        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        RenderTrack(tw)
        tw.RenderEndTag()

        tw.AddAttribute("align", "center")
        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Right Then
            RenderValueLabel(tw)
        End If
        tw.RenderBeginTag(HtmlTextWriterTag.Br)
        tw.RenderEndTag()
        tw.RenderEndTag()

        tw.RenderEndTag()
    End Sub

    ''' <summary>
    ''' Row order here is the order in the page; RenderOuter and RenderValueTextBox still write
    ''' before RenderTableEnd, so their output stays inside the table.
    ''' </summary>
    Protected Overrides Sub RenderContent(ByVal writer As System.Web.UI.HtmlTextWriter)
        RenderTableBegin(writer)
        RenderHeader(writer)
        RenderBody(writer)
        RenderFooter(writer)
        RenderOuter(writer)
        RenderValueTextBox(writer)
        RenderTableEnd(writer)
    End Sub

    ''' <summary>
    ''' The start label sits in the middle of three cells below the body, and the empty outer cells
    ''' keep the columns aligned with the body row.
    ''' </summary>
    Protected Overridable Sub RenderFooter(ByVal tw As System.Web.UI.HtmlTextWriter)
        tw.RenderBeginTag(HtmlTextWriterTag.Tr)

        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        tw.RenderEndTag()

        tw.AddAttribute("align", "center")
        ' The padding value is LabelSpacing's string form, so a 5px spacing gives padding:5px.
        tw.AddAttribute("style", "padding:" & _sliderControl.LabelSpacing.ToString())
        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        RenderStartLabel(tw)
        tw.RenderEndTag()

        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        tw.RenderEndTag()

        tw.RenderEndTag()

        ' A bottom value label gets its own row, and colspan 3 stretches it across all three
        ' columns.
        If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Bottom Then
            tw.RenderBeginTag(HtmlTextWriterTag.Tr)

            tw.AddAttribute("align", "center")
            tw.AddAttribute("colspan", "3")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderValueLabel(tw)
            tw.RenderEndTag()

            tw.RenderEndTag()
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the footer: first the optional top value label row, then the end label row above the
    ''' body.
    ''' </summary>
    Protected Overridable Sub RenderHeader(ByVal tw As System.Web.UI.HtmlTextWriter)
        If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Top Then
            tw.RenderBeginTag(HtmlTextWriterTag.Tr)

            tw.AddAttribute("align", "center")
            tw.AddAttribute("colspan", "3")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderValueLabel(tw)
            tw.RenderEndTag()

            tw.RenderEndTag()
        End If

        tw.RenderBeginTag(HtmlTextWriterTag.Tr)

        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        tw.RenderEndTag()

        tw.AddAttribute("align", "center")
        tw.AddAttribute("style", "padding:" & _sliderControl.LabelSpacing.ToString())
        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        RenderEndLabel(tw)
        tw.RenderEndTag()

        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        tw.RenderEndTag()

        tw.RenderEndTag()
    End Sub

    ''' <summary>
    ''' Collects the border settings into one style string, adding each part only when the control
    ''' has that value set.
    ''' </summary>
    Protected Overridable Sub RenderTrack(ByVal tw As System.Web.UI.HtmlTextWriter)

        Dim style As New System.Text.StringBuilder
        If _sliderControl.BorderStyle <> System.Web.UI.WebControls.BorderStyle.NotSet Then
            style.AppendFormat("border-style:{0};", System.Enum.Format(GetType(System.Web.UI.WebControls.BorderStyle), _sliderControl.BorderStyle, "G"))
        End If

        If _sliderControl.BorderColor <> System.Drawing.Color.Empty Then
            style.AppendFormat("border-color:{0};", System.Drawing.ColorTranslator.ToHtml(_sliderControl.BorderColor))
        End If

        If _sliderControl.BorderWidth <> System.Web.UI.WebControls.Unit.Empty Then
            style.AppendFormat("border-width:{0};", _sliderControl.BorderWidth.ToString)
        End If

        ' The style attribute is added even when no border part was set, leaving it empty.
        tw.AddAttribute("style", style.ToString)

        ' bgcolor is left out only when BackColor is Transparent.
        If _sliderControl.BackColor <> System.Drawing.Color.Transparent Then
            tw.AddAttribute("bgcolor", System.Drawing.ColorTranslator.ToHtml(_sliderControl.BackColor))
        End If

        tw.AddAttribute("align", "center")
        tw.AddAttribute("height", "100%")

        tw.AddAttribute("border", "0")
        tw.AddAttribute("cellpadding", "0")
        tw.AddAttribute("cellspacing", "0")

        tw.RenderBeginTag(HtmlTextWriterTag.Table)

        tw.RenderBeginTag(HtmlTextWriterTag.Tr)

        tw.AddAttribute("align", "center")
        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        ' The start image takes the top row, and the end image takes the bottom row.
        RenderStartImage(tw)
        tw.RenderEndTag()

        tw.RenderEndTag()

        tw.RenderBeginTag(HtmlTextWriterTag.Tr)

        tw.AddAttribute("align", "center")
        tw.AddAttribute("height", "100%")
        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        ' The div is written as raw markup, and its id is the ClientID plus _div, so Slider1 gives
        ' Slider1_div.
        Dim sb As New System.Text.StringBuilder
        sb.Append("<div height='100%' align='center' ")
        sb.AppendFormat(" id= '{0}_div' ", _sliderControl.ClientID)
        sb.Append(" style=""")
        ' The control's own TrackImageUrl wins. The skin image is used only when a skin exists and
        ' its URL is not empty; with neither, no background is set.
        If _sliderControl.TrackImageUrl.Length > 0 Then
            sb.AppendFormat("background-image:url('{0}')!important;", _sliderControl.ResolveUrl(_sliderControl.TrackImageUrl))
        ElseIf Not _skin Is Nothing AndAlso _appliedOrientation.Track.ImageUrl.Length > 0 Then
            sb.AppendFormat("background-image:url('{0}')!important;", _sliderControl.ResolveUrl(_appliedOrientation.Track.ImageUrl))
        End If

        ' The width follows the same precedence: the control's TrackWidth first, then the skin
        ' track width, otherwise no width.
        If _sliderControl.TrackWidth <> Unit.Empty Then
            sb.AppendFormat("width:{0}!important;", _sliderControl.TrackWidth)
        ElseIf Not _skin Is Nothing AndAlso _appliedOrientation.Track.Width <> Unit.Empty Then
            sb.AppendFormat("width:{0}!important;", _appliedOrientation.Track.Width)
        End If

        ' Always closes both the style attribute and the opening div tag, and the div fills the
        ' cell height.
        sb.Append("height:100%;position:relative!important;"">")

        tw.Write(sb.ToString)
        RenderSliderImage(tw)
        tw.Write("</div>") ' end of outer div

        tw.RenderEndTag()

        tw.RenderEndTag()

        tw.RenderBeginTag(HtmlTextWriterTag.Tr)

        tw.AddAttribute("align", "center")
        tw.RenderBeginTag(HtmlTextWriterTag.Td)
        RenderEndImage(tw)
        tw.RenderEndTag()

        tw.RenderEndTag()

        tw.RenderEndTag()
    End Sub
End Class

''' <summary>
''' Vertical renderer that registers its client scripts itself and never reports design mode.
''' </summary>
Friend Class MozillaVerticalRenderer
    Inherits VerticalRenderer

    Public Sub New(ByVal sliderControl As RichSlider)
        MyBase.New(sliderControl)
    End Sub

    Friend Overrides Sub RegisterClientScripts()
        ResourceHelper.RegisterClientScript(GetType(RichSlider), _
                       _sliderControl.Page, ResourceJavaScript.Mozilla)

        ' Adds this control's quoted client ID to a page-wide RichSliders array, so each slider
        ' rendered this way adds one entry.
        Me._sliderControl.Page.RegisterArrayDeclaration("RichSliders", String.Format("'{0}'", _sliderControl.ClientID))

        ' The key comes from the ClientID, so registering again for the same control is ignored;
        ' the script declares an empty array named ClientID_ch.
        _sliderControl.Page.RegisterStartupScript(_sliderControl.ClientID & "_eventHandler", _
         "<script>var " & _sliderControl.ClientID & "_ch = new Array(); </script>")
    End Sub

    Public Overrides ReadOnly Property IsDesignMode() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace

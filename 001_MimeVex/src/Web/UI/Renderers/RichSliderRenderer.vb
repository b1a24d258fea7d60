' Produces the HTML for a slider control. RichSliderRenderer holds the control, an optional loaded
' skin and the skin settings picked by the control's orientation, and supplies overridable pieces:
' images, labels, a hidden value input, a settings span and the table wrapper. Render hands off to
' the MustOverride RenderContent, which HorizontalRenderer implements by laying those pieces out
' as table rows and cells. Image and track settings on the control win over skin values, and skin
' values are used only when a skin loaded. Element ids are built from ClientID with suffixes such
' as _slider, _div, _label and _outer, and numbers are written in the invariant culture.
Imports System.Text
Imports System.Drawing
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Web.UI.WebControls

Namespace Web.UI.Renderers
    Friend MustInherit Class RichSliderRenderer
        ''' <summary>
        ''' Skin settings for the control's orientation. This stays Nothing when no skin is loaded,
        ''' and the image renderers test for that before falling back to skin values.
        ''' </summary>
        Protected _appliedOrientation As SkinManager.SkinOrientation
        ''' <summary>
        ''' Used so numbers render with a period decimal separator whatever the server culture is,
        ''' e.g. 2.5 rather than 2,5.
        ''' </summary>
        Private _invCulture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Protected _skin As SkinManager.Skin
        Protected _sliderControl As RichSlider

        ''' <summary>
        ''' Each concrete renderer registers its own client script resources and page-level
        ''' declarations.
        ''' </summary>
        Friend MustOverride Sub RegisterClientScripts()

        Public Sub New(ByVal sliderControl As RichSlider)
            Me.New(sliderControl, True)
        End Sub

        ''' <summary>
        ''' A skin is loaded only when the control names one and useSkin is True. Otherwise _skin
        ''' and _appliedOrientation remain Nothing, and rendering uses only the control's own
        ''' properties.
        ''' </summary>
        Public Sub New(ByVal sliderControl As RichSlider, ByVal useSkin As Boolean)
            _sliderControl = sliderControl
            If _sliderControl.Skin.Length > 0 Then
                If useSkin Then
                    Try
                        ' The skin path is mapped to a physical file through the current
                        ' HttpContext, so this needs an active request.
                        _skin = SkinManager.Skin.LoadSkin(System.Web.HttpContext.Current.Server.MapPath(_sliderControl.Skin))

                        ' Vertical, or any value other than Horizontal, takes the skin's vertical
                        ' settings.
                        If _sliderControl.Orientation = SliderOientation.Horizontal Then
                            _appliedOrientation = _skin.HorizontalOrientation
                        Else
                            _appliedOrientation = _skin.VerticalOrientation
                        End If
                    Catch ex As System.Exception
                        ' Any failure while loading the skin or reading its orientations is
                        ' wrapped, and the original is kept as the inner exception.
                        Throw New ApplicationException("Unable to load skin", ex)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds an inline CSS string from font and color settings, appending only the parts that
        ''' are set. For example, names Arial and Verdana with bold, underline and strikeout give
        ''' font-family:Arial,Verdana;font-weight:bold;text-decoration:underline
        ''' line-through;text-align:center;.
        ''' </summary>
        Protected Function BuildLabelStyle(ByVal fontInfo As FontInfo, ByVal foreColor As Color) As String
            Dim sb As New System.Text.StringBuilder

            ' Color.Empty means no color was set, so no color rule is written.
            If Not foreColor.Equals(Drawing.Color.Empty) Then
                sb.AppendFormat("color:{0};", ColorTranslator.ToHtml(foreColor))
            End If

            Dim fontNames As String() = fontInfo.Names
            If fontNames.Length > 0 Then
                sb.AppendFormat("font-family:{0};", String.Join(",", fontNames))
            End If

            Dim fs As FontUnit = fontInfo.Size
            If Not (fs.IsEmpty) Then
                ' FontUnit formats itself with its unit, e.g. 12pt.
                sb.AppendFormat("font-size:{0};", fs)
            End If

            If fontInfo.Bold Then
                sb.Append("font-weight:bold;")
            End If

            If fontInfo.Italic Then
                sb.Append("font-style:italic;")
            End If

            Dim underline As Boolean = fontInfo.Underline
            Dim overline As Boolean = fontInfo.Overline
            Dim strikeout As Boolean = fontInfo.Strikeout

            ' Decoration keywords are collected into one text-decoration value, since CSS takes
            ' them space-separated in a single property.
            Dim strTextDec As String = String.Empty
            If underline Then
                strTextDec = "underline"
            End If

            If overline Then
                strTextDec = strTextDec & " overline"
            End If

            If strikeout Then
                strTextDec = strTextDec & " line-through"
            End If
            If strTextDec.Length > 0 Then
                sb.AppendFormat("text-decoration:{0};", strTextDec)
            End If

            ' Labels are always centered, so the returned string is never empty.
            sb.Append("text-align:center;")

            BuildLabelStyle = sb.ToString()

        End Function

        ''' <summary>
        ''' This is the entry point the control uses; the layout itself comes from the subclass's
        ''' RenderContent.
        ''' </summary>
        Friend Sub Render(ByVal writer As HtmlTextWriter)
            RenderContent(writer)
        End Sub

        ''' <summary>
        ''' For each of src, width and height, the control's setting is used first and the skin's
        ''' only when the control's is empty. If neither is set, the attribute is left out. The CSS
        ''' class comes only from the control.
        ''' </summary>
        Protected Overridable Sub RenderEndImage(ByVal writer As HtmlTextWriter)
            If _sliderControl.EndImageUrl.Length > 0 Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_sliderControl.EndImageUrl))
            ElseIf _appliedOrientation IsNot Nothing AndAlso _appliedOrientation.EndImage.Url.Length > 0 Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_appliedOrientation.EndImage.Url))
            End If
            If _sliderControl.EndImageWidth <> Unit.Empty Then
                writer.AddAttribute("width", _sliderControl.EndImageWidth.ToString())
            ElseIf _appliedOrientation IsNot Nothing AndAlso _appliedOrientation.EndImage.Width <> Unit.Empty Then
                writer.AddAttribute("width", _appliedOrientation.EndImage.Width.ToString())
            End If
            If _sliderControl.EndImageHeight <> Unit.Empty Then
                writer.AddAttribute("height", _sliderControl.EndImageHeight.ToString())
            ElseIf _appliedOrientation IsNot Nothing AndAlso _appliedOrientation.EndImage.Height <> Unit.Empty Then
                writer.AddAttribute("height", _appliedOrientation.EndImage.Height.ToString())
            End If
            If _sliderControl.EndImageCss.Length > 0 Then
                writer.AddAttribute("class", _sliderControl.EndImageCss)
            End If
            ' The attributes added above are consumed by this begin tag, so all of them must be
            ' added before it.
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        End Sub

        Protected Overridable Sub RenderEndLabel(ByVal writer As HtmlTextWriter)
            ' The span is written as raw markup rather than through the writer's tag stack, and
            ' its style comes from the control's Font and ForeColor.
            writer.Write("<span ")
            Dim strStyle As String = Me.BuildLabelStyle(_sliderControl.Font, _sliderControl.ForeColor)
            If strStyle.Length > 0 Then
                writer.Write(String.Format(" style='{0}' ", strStyle))
            End If

            writer.Write(">")
            writer.Write(_sliderControl.EndLabel)
            writer.Write("</span>")
        End Sub

        ''' <summary>
        ''' Emits an empty span whose custom attributes carry the slider's settings into the page.
        ''' Booleans and enum names are lowercased and numbers use the invariant culture, so a
        ''' StartValue of 0.5 is written as 0.5 on any server.
        ''' </summary>
        Protected Overridable Sub RenderOuter(ByVal writer As HtmlTextWriter)
            If _sliderControl.AutoPostBack Then
                ' Holds the script the page generates for posting back this control, and is
                ' written only when AutoPostBack is on.
                writer.AddAttribute("AutoPostBack", _sliderControl.Page.GetPostBackClientEvent(_sliderControl, String.Empty))
            End If
            writer.AddAttribute("Enabled", _sliderControl.Enabled.ToString().ToLower())
            writer.AddAttribute("StartValue", _sliderControl.StartValue.ToString(_invCulture))
            writer.AddAttribute("EndValue", _sliderControl.EndValue.ToString(_invCulture))
            writer.AddAttribute("Orientation", _sliderControl.Orientation.ToString().ToLower())
            writer.AddAttribute("WidthAlignment", _sliderControl.SliderWidthAlignment.ToString().ToLower())
            writer.AddAttribute("Limit", _sliderControl.SliderLimit.ToString(_invCulture).ToLower())
            writer.AddAttribute("SmallChange", _sliderControl.SliderStepSmall.ToString(_invCulture))
            writer.AddAttribute("LargeChange", _sliderControl.SliderStepLarge.ToString(_invCulture))
            writer.AddAttribute("ValuePosition", _sliderControl.ValueLabelPosition.ToString().ToLower())
            writer.AddAttribute("id", _sliderControl.ClientID & "_outer")
            writer.RenderBeginTag(HtmlTextWriterTag.Span)
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Renders the draggable thumb image. Its src, width and height follow the same
        ''' control-then-skin precedence as the end image.
        ''' </summary>
        Protected Overridable Sub RenderSliderImage(ByVal writer As HtmlTextWriter)
            If _sliderControl.SliderImageUrl.Length > 0 Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_sliderControl.SliderImageUrl))
            ElseIf _appliedOrientation IsNot Nothing AndAlso _appliedOrientation.SliderImage.Url.Length > 0 Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_appliedOrientation.SliderImage.Url))
            End If
            If _sliderControl.SliderImageWidth <> Unit.Empty Then
                writer.AddAttribute("width", _sliderControl.SliderImageWidth.ToString())
            ElseIf _appliedOrientation IsNot Nothing AndAlso _appliedOrientation.SliderImage.Width <> Unit.Empty Then
                writer.AddAttribute("width", _appliedOrientation.SliderImage.Width.ToString())
            End If
            If _sliderControl.SliderImageHeight <> Unit.Empty Then
                writer.AddAttribute("height", _sliderControl.SliderImageHeight.ToString())
            ElseIf _appliedOrientation IsNot Nothing AndAlso _appliedOrientation.SliderImage.Height <> Unit.Empty Then
                writer.AddAttribute("height", _appliedOrientation.SliderImage.Height.ToString())
            End If
            writer.AddAttribute("dragEnabled", "true")
            writer.AddAttribute("id", _sliderControl.ClientID & "_slider")
            ' The thumb starts hidden and is absolutely positioned above the track, inside the
            ' relatively positioned div written by RenderTrack.
            writer.AddAttribute("style", "visibility:hidden;position:absolute;cursor:pointer;cursor:hand;z-index:100")

            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        End Sub

        Protected Overridable Sub RenderStartImage(ByVal writer As HtmlTextWriter)
            ' Uses the same precedence as RenderEndImage, applied to the start image settings.
            If _sliderControl.StartImageUrl.Length > 0 Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_sliderControl.StartImageUrl))
            ElseIf _appliedOrientation IsNot Nothing AndAlso _appliedOrientation.StartImage.Url.Length > 0 Then
                writer.AddAttribute("src", _sliderControl.ResolveUrl(_appliedOrientation.StartImage.Url))
            End If
            If _sliderControl.StartImageWidth <> Unit.Empty Then
                writer.AddAttribute("width", _sliderControl.StartImageWidth.ToString())
            ElseIf _appliedOrientation IsNot Nothing AndAlso _appliedOrientation.StartImage.Width <> Unit.Empty Then
                writer.AddAttribute("width", _appliedOrientation.StartImage.Width.ToString())
            End If
            If _sliderControl.StartImageHeight <> Unit.Empty Then
                writer.AddAttribute("height", _sliderControl.StartImageHeight.ToString())
            ElseIf _appliedOrientation IsNot Nothing AndAlso _appliedOrientation.StartImage.Height <> Unit.Empty Then
                writer.AddAttribute("height", _appliedOrientation.StartImage.Height.ToString())
            End If
            If _sliderControl.StartImageCss.Length > 0 Then
                writer.AddAttribute("class", _sliderControl.StartImageCss)
            End If
            writer.RenderBeginTag(HtmlTextWriterTag.Img)
            writer.RenderEndTag()
        End Sub

        Protected Overridable Sub RenderStartLabel(ByVal writer As HtmlTextWriter)
            writer.Write("<span ")
            Dim strStyle As String = Me.BuildLabelStyle(_sliderControl.Font, _sliderControl.ForeColor)
            If strStyle.Length > 0 Then
                writer.Write(String.Format(" style='{0}' ", strStyle))
            End If
            writer.Write(">")
            writer.Write(_sliderControl.StartLabel)
            writer.Write("</span>")
        End Sub

        ''' <summary>
        ''' Writes the opening table tag directly as text and copies each entry of the control's
        ''' Style collection into its style attribute, so Style color=blue gives
        ''' style='color:blue;'. Because this bypasses the writer's tag stack, RenderTableEnd must
        ''' be what closes it.
        ''' </summary>
        Protected Overridable Sub RenderTableBegin(ByVal writer As HtmlTextWriter)
            Dim strTableStyle As New StringBuilder()
            strTableStyle.AppendFormat("<table id='{0}_sliderTable' style='", _sliderControl.ClientID)
            For Each styleKey As String In _sliderControl.Style.Keys
                strTableStyle.AppendFormat("{0}:{1};", styleKey, _sliderControl.Style(styleKey))
            Next

            strTableStyle.Append("' ")

            If _sliderControl.Width <> Unit.Empty Then
                ' Unit formats with its type, e.g. 200px.
                strTableStyle.AppendFormat(" width='{0}' ", _sliderControl.Width)
            End If

            If _sliderControl.Height <> Unit.Empty Then
                strTableStyle.AppendFormat(" height='{0}' ", _sliderControl.Height)
            End If

            ' Marks the whole table as disabled when the control is disabled.
            If Not _sliderControl.Enabled Then
                strTableStyle.Append(" disabled = 'true' ")
            End If

            strTableStyle.Append(" cellspacing='0' cellpadding='0'>")
            writer.Write(strTableStyle.ToString())
        End Sub

        Protected Overridable Sub RenderTableEnd(ByVal writer As HtmlTextWriter)
            writer.Write("</table>")
        End Sub

        ''' <summary>
        ''' Writes the current value in a div with id ClientID_label, but only when the value label
        ''' is enabled. Its style comes from the value label's own font and color rather than the
        ''' control's.
        ''' </summary>
        Protected Overridable Sub RenderValueLabel(ByVal writer As HtmlTextWriter)
            If _sliderControl.ValueLabelIsEnabled Then
                writer.Write(String.Format("<div id='{0}_label' ", _sliderControl.ClientID))
                writer.Write(String.Format(" style='{0}' ", Me.BuildLabelStyle(_sliderControl.ValueLabelFont, _sliderControl.ValueLabelForeColor)))
                writer.Write(">")
                writer.Write(_sliderControl.Value.ToString(_invCulture))
                writer.Write("</div>")
            End If
        End Sub

        ''' <summary>
        ''' A hidden input holds the value. Its id is ClientID and its name is UniqueID, so the
        ''' posted form field is keyed by the control's unique id.
        ''' </summary>
        Protected Overridable Sub RenderValueTextBox(ByVal writer As HtmlTextWriter)
            writer.AddAttribute("type", "hidden")
            writer.AddAttribute("size", "2")
            writer.AddAttribute("value", _sliderControl.Value.ToString(_invCulture))
            writer.AddAttribute("id", _sliderControl.ClientID)
            writer.AddAttribute("name", _sliderControl.UniqueID)
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Subclasses decide the layout and call the pieces above in their own order.
        ''' </summary>
        Protected MustOverride Sub RenderContent(ByVal writer As HtmlTextWriter)
        Public MustOverride ReadOnly Property IsDesignMode() As Boolean
    End Class

    ''' <summary>
    ''' Lays the slider out horizontally: the start label, track and end label sit in one row, and
    ''' the value label goes beside them or in its own row above or below.
    ''' </summary>
    Friend MustInherit Class HorizontalRenderer
        Inherits RichSliderRenderer
        Public Sub New(ByVal sliderControl As RichSlider)
            MyBase.New(sliderControl)
        End Sub

        Public Sub New(ByVal sliderControl As RichSlider, ByVal useSkin As Boolean)
            MyBase.new(sliderControl, useSkin)
        End Sub

        ''' <summary>
        ''' Writes one row: the left cells, then a full-width middle cell holding the track, then
        ''' the right cells.
        ''' </summary>
        Protected Overridable Sub RenderBody(ByVal tw As System.Web.UI.HtmlTextWriter)
            tw.RenderBeginTag(HtmlTextWriterTag.Tr)
            RenderLeft(tw)
            tw.AddAttribute("valign", "middle")
            tw.AddAttribute("width", "100%")
            tw.AddAttribute("align", "right")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderTrack(tw)
            tw.RenderEndTag()
            RenderRight(tw)
            tw.RenderEndTag()
        End Sub

        ''' <summary>
        ''' The call order fixes the layout. The header row goes before the body for Top and after
        ''' it for Bottom, while Left and Right are handled inside RenderLeft and RenderRight. The
        ''' hidden input and the settings span follow, and then the table is closed.
        ''' </summary>
        Protected Overrides Sub RenderContent(ByVal writer As System.Web.UI.HtmlTextWriter)
            RenderTableBegin(writer)
            If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Top Then
                RenderHeader(writer)
            End If
            RenderBody(writer)
            If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Bottom Then
                RenderHeader(writer)
            End If
            RenderValueTextBox(writer)
            RenderOuter(writer)
            RenderTableEnd(writer)
        End Sub

        Protected Overridable Sub RenderHeader(ByVal tw As System.Web.UI.HtmlTextWriter)
            tw.RenderBeginTag(HtmlTextWriterTag.Tr)
            ' A single cell spanning five columns carries the value label across the row.
            tw.AddAttribute("colspan", "5")
            tw.AddAttribute("align", "center")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderValueLabel(tw)
            tw.RenderEndTag()
            tw.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Adds a value label cell first when the label is on the left, then the start label cell,
        ''' padded by LabelSpacing.
        ''' </summary>
        Protected Overridable Sub RenderLeft(ByVal tw As System.Web.UI.HtmlTextWriter)
            If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Left Then
                tw.AddAttribute("valign", "middle")
                tw.RenderBeginTag(HtmlTextWriterTag.Td)
                RenderValueLabel(tw)
                tw.RenderEndTag()
            End If
            tw.AddAttribute("valign", "middle")
            tw.AddAttribute("nowrap", "true")
            tw.AddAttribute("style", "padding:" & _sliderControl.LabelSpacing.ToString())
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderStartLabel(tw)
            tw.RenderEndTag()
        End Sub

        ''' <summary>
        ''' Mirrors RenderLeft: the end label cell comes first, then the value label cell when the
        ''' label is on the right.
        ''' </summary>
        Protected Overridable Sub RenderRight(ByVal tw As System.Web.UI.HtmlTextWriter)
            tw.AddAttribute("valign", "middle")
            tw.AddAttribute("nowrap", "true")
            tw.AddAttribute("style", "padding:" & _sliderControl.LabelSpacing.ToString())
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderEndLabel(tw)
            tw.RenderEndTag()
            If _sliderControl.ValueLabelPosition = SliderValueLabelPosition.Right Then
                tw.AddAttribute("valign", "middle")
                tw.AddAttribute(HtmlTextWriterAttribute.Nowrap, "True")
                tw.RenderBeginTag(HtmlTextWriterTag.Td)
                RenderValueLabel(tw)
                tw.RenderEndTag()
            End If
        End Sub

        ''' <summary>
        ''' Builds a nested table with three cells: the start image, the track div holding the
        ''' thumb, and the end image. Border settings become inline CSS only when set, e.g.
        ''' BorderStyle.Solid with a 1px width gives border-style:Solid;border-width:1px;.
        ''' </summary>
        Protected Overridable Sub RenderTrack(ByVal tw As System.Web.UI.HtmlTextWriter)
            Dim sb As New StringBuilder
            If _sliderControl.BorderStyle <> BorderStyle.NotSet Then
                sb.AppendFormat("border-style:{0};", [Enum].Format(GetType(BorderStyle), _sliderControl.BorderStyle, "G"))
            End If
            If _sliderControl.BorderColor <> Drawing.Color.Empty Then
                sb.AppendFormat("border-color:{0};", ColorTranslator.ToHtml(_sliderControl.BorderColor))
            End If
            If _sliderControl.BorderWidth <> Unit.Empty Then
                sb.AppendFormat("border-width:{0};", _sliderControl.BorderWidth.ToString())
            End If

            tw.AddAttribute("style", sb.ToString())

            ' A bgcolor attribute is written unless the control's back color is exactly
            ' Transparent.
            If _sliderControl.BackColor <> Drawing.Color.Transparent Then
                tw.AddAttribute("bgcolor", ColorTranslator.ToHtml(_sliderControl.BackColor))
            End If

            tw.AddAttribute("align", "center")
            tw.AddAttribute("width", "100%")
            tw.AddAttribute("border", "0")
            tw.AddAttribute("cellpadding", "0")
            tw.AddAttribute("cellspacing", "0")
            tw.RenderBeginTag(HtmlTextWriterTag.Table)
            tw.RenderBeginTag(HtmlTextWriterTag.Tr)
            tw.AddAttribute("valign", "middle")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderStartImage(tw)
            tw.RenderEndTag()

            tw.AddAttribute("valign", "center")
            tw.AddAttribute("width", "100%")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            Dim sbSliderImage As New StringBuilder()
            sbSliderImage.Append("<div align='center' ")
            sbSliderImage.AppendFormat(" id= '{0}_div' ", _sliderControl.ClientID)
            sbSliderImage.Append(" style=""")
            ' The track image and thickness take the control's values first, then the skin's when
            ' a skin was loaded.
            If _sliderControl.TrackImageUrl.Length > 0 Then
                sbSliderImage.AppendFormat("background-image:url('{0}')!important;", _sliderControl.ResolveUrl(_sliderControl.TrackImageUrl))
            ElseIf Not _skin Is Nothing AndAlso _appliedOrientation.Track.ImageUrl.Length > 0 Then
                sbSliderImage.AppendFormat("background-image:url('{0}')!important;", _sliderControl.ResolveUrl(_appliedOrientation.Track.ImageUrl))
            End If

            If _sliderControl.TrackWidth <> Unit.Empty Then
                ' In this horizontal layout the track width setting is the track's thickness, so
                ' it becomes the div's CSS height.
                sbSliderImage.AppendFormat("height:{0}!important;", _sliderControl.TrackWidth)
            ElseIf Not _skin Is Nothing AndAlso _appliedOrientation.Track.Width <> Unit.Empty Then
                sbSliderImage.AppendFormat("height:{0}!important;", _appliedOrientation.Track.Width)
            End If

            ' position:relative makes this div the reference point for the absolutely positioned
            ' thumb inside it.
            sbSliderImage.Append("width:100%!important;position:relative!important;"">")

            tw.Write(sbSliderImage.ToString())
            RenderSliderImage(tw)
            tw.Write("</div>")
            tw.RenderEndTag()

            tw.AddAttribute("valign", "middle")
            tw.RenderBeginTag(HtmlTextWriterTag.Td)
            RenderEndImage(tw)
            tw.RenderEndTag()

            ' Closes the row and then the nested table opened above.
            tw.RenderEndTag()
            tw.RenderEndTag()
        End Sub

    End Class
End Namespace

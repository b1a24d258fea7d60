' Fallback renderer that writes the slider as a plain select element instead of a graphical track
' and registers no client script. The option list runs from StartValue in SliderStepSmall
' increments, and the option equal to Value is marked selected. Naming the select with UniqueID
' makes the chosen value post back under the control's key.
Imports System.Web.UI
Imports System.Text

Namespace Web.UI.Renderers

    Friend Class NotSupportRenderer : Inherits RichSliderRenderer

        Public Sub New(ByVal sliderControl As RichSlider)
            MyBase.New(sliderControl)
        End Sub

        Friend Overrides Sub RegisterClientScripts()
        End Sub

        Protected Overrides Sub RenderContent(ByVal writer As System.Web.UI.HtmlTextWriter)
            Dim sb As New StringBuilder
            sb.AppendFormat("<select id='{0}' name='{1}'", _sliderControl.ClientID, _sliderControl.UniqueID)
            If Not _sliderControl.Enabled Then
                sb.Append(" disabled ")
            End If
            sb.Append(">")
            Dim index As Decimal = _sliderControl.StartValue
            ' With StartValue 0, EndValue 10 and step 3, the loop emits 0, 3, 6, 9 and exits with
            ' index 12.
            Do While (index < _sliderControl.EndValue)
                ' An option is selected only on an exact match, so a Value off the step grid
                ' selects nothing and the browser shows the first option.
                sb.AppendFormat("<option {0} >{1}</option>", IIf(index = _sliderControl.Value, "selected", String.Empty), index)
                index += _sliderControl.SliderStepSmall
            Loop
            ' Continuing the example, index becomes 15, which differs from 10, so EndValue 10 is
            ' appended as a final option.
            index += _sliderControl.SliderStepSmall
            If index <> _sliderControl.EndValue Then
                sb.AppendFormat("<option {0} >{1}</option>", IIf(_sliderControl.EndValue = _sliderControl.Value, "selected", String.Empty), _sliderControl.EndValue)
            End If
            sb.Append("</select>")
            writer.Write(sb.ToString)
        End Sub

        Public Overrides ReadOnly Property IsDesignMode() As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

End Namespace

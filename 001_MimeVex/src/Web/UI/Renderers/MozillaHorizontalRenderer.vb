' Horizontal slider renderer for the Mozilla script: it keeps the base horizontal layout,
' registers the Mozilla script resource and the page-level client declarations, and always reports
' that it is not in design mode.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.Renderers
    ''' <summary>
    ''' Renders the horizontal slider control.
    ''' </summary>
    Friend Class MozillaHorizontalRenderer
        Inherits HorizontalRenderer

        Public Sub New(ByVal sliderControl As RichSlider)
            MyBase.new(sliderControl)
        End Sub

        Friend Overrides Sub RegisterClientScripts()
            Util.ResourceHelper.RegisterClientScript(GetType(RichSlider), _
                         _sliderControl.Page, _
                         Util.ResourceJavaScript.Mozilla)

            ' Adds the quoted ClientID to the page's RichSliders client array, and declares an
            ' empty array named ClientID_ch once per control, keyed by ClientID_eventHandler.
            _sliderControl.Page.RegisterArrayDeclaration("RichSliders", String.Format("'{0}'", _sliderControl.ClientID))
            _sliderControl.Page.RegisterStartupScript(_sliderControl.ClientID & "_eventHandler", "<script>var " & _
                            _sliderControl.ClientID & "_ch = new Array(); </script>")
        End Sub

        Public Overrides ReadOnly Property IsDesignMode() As Boolean
            Get
                Return False
            End Get
        End Property

    End Class
End Namespace

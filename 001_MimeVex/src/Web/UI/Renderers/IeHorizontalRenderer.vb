' Renders a horizontal slider for Internet Explorer, adding IE script registration to the base
' renderer; every registration step reads the slider's Page and ClientID.
Imports MimeVex.Web.UI.Util

Imports System.Web.UI

Namespace Web.UI.Renderers

    ''' <summary>
    ''' Render a Slider for Internet Explorer.
    ''' </summary>
    Friend Class IeHorizontalRenderer
        Inherits HorizontalRenderer

        Public Sub New(ByVal sliderControl As RichSlider)
            MyBase.New(sliderControl)
        End Sub

        Friend Overrides Sub RegisterClientScripts()
            ResourceHelper.RegisterClientScript(GetType(RichSlider), _sliderControl.Page, ResourceJavaScript.Ie)
            ' Each slider adds its quoted client ID to the page-wide RichSliders array, one
            ' element per slider.
            _sliderControl.Page.RegisterArrayDeclaration("RichSliders", String.Format("'{0}'", _sliderControl.ClientID))
            ' The key is derived from ClientID, so each slider gets its own empty array.
            _sliderControl.Page.RegisterStartupScript(_sliderControl.ClientID & "_eventHandler", "<script>var " & _sliderControl.ClientID & "_ch = new Array(); </script>")
        End Sub

        Public Overrides ReadOnly Property IsDesignMode() As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

End Namespace

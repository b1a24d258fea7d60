' Design-time version of the vertical slider renderer, built on VerticalRenderer with False as the
' second constructor argument. It registers no client scripts and draws no start or end images. It
' replaces the track with a fixed HTML table showing a gray line and a gray thumb block, and
' reports IsDesignMode as True. The designer surface therefore gets a static picture that does not
' depend on the slider's image or track settings.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.Design
    Friend Class DesignerVerticalRenderer
        Inherits Renderers.VerticalRenderer

        Sub New(ByVal sliderControl As RichSlider)
            MyBase.New(sliderControl, False)
        End Sub

        ''' <summary>
        ''' Left empty so nothing is registered with a Page while the control is drawn in the
        ''' designer.
        ''' </summary>
        Friend Overrides Sub RegisterClientScripts()
            'do nothing
        End Sub

        Protected Overrides Sub RenderEndImage(ByVal writer As System.Web.UI.HtmlTextWriter)
            'do nothing
        End Sub

        Protected Overrides Sub RenderStartImage(ByVal writer As System.Web.UI.HtmlTextWriter)
            'do nothing
        End Sub

        Protected Overrides Sub RenderTrack(ByVal writer As System.Web.UI.HtmlTextWriter)
            ' The track is a three-row table. The first row's two 50% rowspan cells fill the outer
            ' columns of every row, so the later rows supply only the middle cells. The top and
            ' bottom rows draw a thin gray vertical line between 11-pixel spacers. The 10-pixel
            ' middle row spans those three cells to draw a 24-pixel gray thumb box.
            writer.Write("<table cellspacing='0' cellpadding='0' width='100%' height='100%'>" & vbLf & _
                vbTab & "<tr height='50%'>" & vbLf & _
                vbTab & vbTab & "<td rowspan='3' width='50%'><br></td>" & vbLf & _
                vbTab & vbTab & "<td width='11'><br></td>" & vbLf & _
                vbTab & vbTab & "<td width='2' style='border-left:solid 1px silver;border-top:solid 1px silver;border-right:solid 1px gainsboro' bgcolor='gray'><div style='width:1px'></div></td>" & vbLf & _
                vbTab & vbTab & "<td width='11'><br></td>" & vbLf & _
                vbTab & vbTab & "<td rowspan='3' width='50%'></td>" & vbLf & _
                vbTab & "</tr>" & vbLf & _
                vbTab & "<tr height='10'>" & vbLf & _
                vbTab & vbTab & "<td width='24' style='border:solid 1px gainsboro; border-bottom:solid 1px silver;border-left:solid 1px silver;'  colspan='3' bgcolor='gray'><div style='width:24px;height:10px;font:5px verdana'></div></td>" & vbLf & _
                vbTab & "</tr>" & vbTab & vbTab & vbLf & _
                vbTab & "<tr height='50%'>" & vbLf & _
                vbTab & vbTab & "<td width='11'><br></td>" & vbLf & _
                vbTab & vbTab & "<td width='1'  style='border-left:solid 1px silver;border-bottom:solid 1px gainsboro;border-right:solid 1px gainsboro' bgcolor='gray'><div style='width:1px'></div></td>" & vbLf & _
                vbTab & vbTab & "<td width='11'><br></td>" & vbLf & _
                vbTab & "</tr>" & vbLf & _
                "</table>")
        End Sub

        ''' <summary>
        ''' Fixed to True so base-class code can tell it is running in the designer.
        ''' </summary>
        Public Overrides ReadOnly Property IsDesignMode() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class
End Namespace

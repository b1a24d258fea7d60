' Renders a table row whose cells, parsed from inner markup into Cells, are written in order
' between its attributed tr tags. Every cell must be a SiteMapTableCell, or the loop's cast fails.
Imports System.Web.UI
Imports System.ComponentModel

Namespace Web.UI

    <ToolboxItem(False) _
    , ParseChildren(True, "Cells")> _
    Public Class SiteMapTableRow
        Inherits System.Web.UI.WebControls.TableRow

        Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
            Me.AddAttributesToRender(output)
            output.RenderBeginTag(HtmlTextWriterTag.Tr)

            ' Render all cells in the row
            For Each cell As SiteMapTableCell In Cells
                cell.RenderControl(output)
            Next

            output.RenderEndTag()
        End Sub

    End Class

End Namespace

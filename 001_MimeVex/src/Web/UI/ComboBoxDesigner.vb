Imports System.Web.UI.Design
Imports System.Web.UI
Imports Control = System.Web.UI.Control
Imports System.IO
Imports System.Text

Namespace Web.UI
    ''' <summary>
    ''' Design-time view for ComboBox. It shows the down-level rendering in the designer surface.
    ''' </summary>
    Friend Class ComboBoxDesigner
        Inherits ControlDesigner

        Public Overrides Function GetDesignTimeHtml() As String
            Try

                Dim combo As ComboBox = CType(Component, ComboBox)

                ' Use a StringBuilder to hold the generated HTML.
                Dim sb As New StringBuilder()
                ' Both writers wrap sb, so the HTML in sb is complete only after both flushes
                ' below.
                Dim sw As New StringWriter(sb)
                Dim htw As New HtmlTextWriter(sw)

                ' Render the control (or any HTML string) into the
                ' HtmlTextWriter.
                combo.RenderDownLevel(htw)

                ' Flush the HtmlTextWriter and StringWriter.
                htw.Flush()
                sw.Flush()

                ' Return the generated HTML in the StringBuilder.
                Return sb.ToString()

            Catch ex As Exception

                ' Any failure is turned into a placeholder that shows the exception text, so the
                ' error does not reach the designer.
                Return CreatePlaceHolderDesignTimeHtml("Error generating design-time " & _
                   "HTML:" & ControlChars.Lf & ControlChars.Lf & ex.ToString())

            End Try
        End Function
    End Class

End Namespace

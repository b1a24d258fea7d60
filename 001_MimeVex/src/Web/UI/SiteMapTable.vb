' Renders a table whose rows are parsed from inner markup into Rows and written one by one. It
' also holds a ParentSiteMap reference that this class only stores.
Imports System.Web.UI
Imports System.ComponentModel

Namespace Web.UI

    <ToolboxItem(False) _
    , ParseChildren(True, "Rows")> _
    Public Class SiteMapTable
        Inherits System.Web.UI.WebControls.Table

        ' ----- PROPERTIES -----
        Private _parentSiteMap As SiteMap
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ParentSiteMap() As SiteMap
            Get
                Return _parentSiteMap
            End Get
            Set(ByVal Value As SiteMap)
                _parentSiteMap = Value
            End Set
        End Property

        ' ----- RENDER -----
        Protected Overrides Sub Render(ByVal output As System.Web.UI.HtmlTextWriter)
            ' Attributes go onto the writer first so that RenderBeginTag places them on the table
            ' tag.
            Me.AddAttributesToRender(output)
            output.RenderBeginTag(HtmlTextWriterTag.Table)

            ' Render all rows in the collection
            For Each tr As SiteMapTableRow In Rows
                ' The typed loop casts every row, so a row that is not a SiteMapTableRow raises
                ' InvalidCastException.
                tr.RenderControl(output)
            Next

            output.RenderEndTag()
        End Sub

    End Class

End Namespace

' Gives the web forms designer a fixed placeholder for the inline helper control instead of
' rendering the control.
Imports System
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Web.UI

Imports System.Web.UI.Design

Namespace RapidSpell.Design
    Public Class RapidSpellWInlineHelperDesigner
        Inherits System.Web.UI.Design.ControlDesigner
        Public Overrides Function GetDesignTimeHtml() As String
            ' The dashed border and padding outline the control on the design surface, and the
            ' text never changes with property values.
            Return "<span style='font-family: batang, tahoma, verdana, arial; font-size:20pt; border: 1px dashed #dddddd;padding:5px;'>" + "RapidSpellWInlineHelper" + "</span>"
        End Function 'GetDesignTimeHtml
    End Class
End Namespace

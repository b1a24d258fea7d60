' Parses the control's markup without whitespace literals between tags. Nested content is accepted
' only when its sub-builder has no control type; any nested control aborts parsing with an
' exception naming both types.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls.WebControl

Namespace Web.UI
Public Class EmailHyperlinkBuilder
    Inherits System.Web.UI.ControlBuilder

    Public Overrides Function AllowWhitespaceLiterals() As Boolean
        Return False
    End Function

    Public Overrides Sub AppendSubBuilder(ByVal subBuilder As ControlBuilder)
        ' A Nothing ControlType lets non-control content through to the base builder.
        If subBuilder.ControlType Is Nothing Then
            MyBase.AppendSubBuilder(subBuilder)
        Else
            Throw New InvalidOperationException(String.Format( _
                "Control {0} may not contain {1}", _
                ControlType.FullName, _
                subBuilder.ControlType.FullName))
        End If
    End Sub
End Class
End Namespace

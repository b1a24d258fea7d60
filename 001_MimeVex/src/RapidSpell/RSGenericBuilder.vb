Imports System.Web.UI
Imports System.Collections

Namespace RapidSpell

''' <summary>
''' RapidSpell generic controls builder
''' </summary>
Public Class RSGenericBuilder
    Inherits ControlBuilder
    Public Overrides Function AllowWhitespaceLiterals() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Literal text inside the tag is discarded.
    ''' </summary>
    Public Overrides Sub AppendLiteralString(ByVal s As String)
        ' Leave blank to keep whitespace from ending up in Content
    End Sub
    ''' <summary>
    ''' No nested tag gets a control type from this builder.
    ''' </summary>
    Public Overrides Function GetChildControlType(ByVal tagName As String, ByVal attributes As IDictionary) As Type
        Return Nothing
    End Function
End Class

End Namespace

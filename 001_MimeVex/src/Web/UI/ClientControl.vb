' ClientTemplate keeps its markup as a single LiteralControl child and renders itself as a
' JavaScript array literal of its ID and escaped text. ClientTemplateCollection calls each
' template's ToString and wraps the results in an outer JavaScript array, giving client script a
' list of ID and template pairs.
Imports System
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Web

Namespace Web.UI
    <ToolboxItem(False)> _
    Public Class ClientTemplate
        Inherits Control
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue("")> _
    Public Property Text() As String
            Get
                ' Only a literal at index 0 counts, so any other first child makes Text read as
                ' "".
                If Me.Controls.Count > 0 AndAlso TypeOf Me.Controls(0) Is LiteralControl Then
                    Return CType(Me.Controls(0), LiteralControl).Text
                Else
                    Return ""
                End If

            End Get
            Set(ByVal value As String)
                ' Clearing first keeps the new literal at index 0, where the getter looks.
                Me.Controls.Clear()
                Me.Controls.Add(New LiteralControl(value))
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' The ID goes in unescaped, so ID "t1" with text "a'b" gives ['t1','a\'b'].
            Return "['" + Me.ID + "'," + TextToJsString(Me) + "]"
        End Function

        Friend Shared Function TextToJsString(ByVal clientTemplate As ClientTemplate) As String
            If Not clientTemplate Is Nothing AndAlso clientTemplate.Text IsNot Nothing Then
                ' Line breaks are dropped rather than escaped, and backslashes are doubled before
                ' quotes get their backslash, so that added backslash is not doubled again.
                Return "'" + clientTemplate.Text.Replace(vbLf, "").Replace(vbCr, "").Replace("\", "\\").Replace("'", "\'") + "'"
            Else
                Return "null"
            End If
        End Function
    End Class

    Public Class ClientTemplateCollection
        Inherits CollectionBase
        Public Default ReadOnly Property Item(ByVal index As Integer) As ClientTemplate
            Get
                Return CType(Me.List(index), ClientTemplate)
            End Get
        End Property

        Public Function Add(ByVal template As ClientTemplate) As Integer
            Return Me.List.Add(template)
        End Function

        Public Overrides Function ToString() As String
            ' With no items the array has length zero and the result is "[]".
            Dim strs As String() = New String(Me.List.Count - 1) {}
            For i As Integer = 0 To strs.Length - 1
                strs(i) = Me.List(i).ToString()
            Next
            Return "[" + String.Join(",", strs) + "]"
        End Function
    End Class
End Namespace

' Holds one node of a tree: a value, a SubGroup list, a ParentGroup link, and index, path and
' render-count fields.
Imports System

Namespace Web.UI
    Friend Class ServerGroup

        Public SubGroup As New ArrayList

        Friend RenderCount As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As Object)
            Me.Value = value
        End Sub

        Public Index As Integer

        Public [Value] As Object

        Public Path As String

        Public ParentGroup As ServerGroup
    End Class
End Namespace

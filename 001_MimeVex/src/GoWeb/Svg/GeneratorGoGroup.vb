' Emits SVG for a GoGroup. After the base generator runs, it hands each member to the shared
' Writer, first for definitions and then for the body, in the group's enumeration order.
Imports System.Web
Imports System.Web.UI
Imports MimeVex.GoWeb


Namespace GoWeb.Svg
    Friend Class GeneratorGoGroup
        Inherits GoSvgGenerator

        Public Sub New()
            ' Registers which object type this generator handles.
            MyBase.TransformerType = GetType(GoGroup)
        End Sub

        Public Overrides Sub GenerateBody(ByVal obj As Object)
            MyBase.GenerateBody(obj)
            Dim group As GoGroup = DirectCast(obj, GoGroup)
            For Each member As GoObject In group
                Me.Writer.GenerateObject(member)
            Next
        End Sub

        Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
            MyBase.GenerateDefinitions(obj)
            Dim group As GoGroup = DirectCast(obj, GoGroup)
            For Each member As GoObject In group
                Me.Writer.DefineObject(member)
            Next
        End Sub

    End Class
End Namespace

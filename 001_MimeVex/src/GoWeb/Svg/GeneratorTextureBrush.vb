' Writes an SVG fill for a texture brush. GenerateDefinitions registers the brush and emits a
' pattern with id "B" plus its shared id, tiled at the image's size and using the image defined as
' "S" plus its id. GenerateAttributes then points fill at that pattern, but only if the brush was
' registered.
Namespace GoWeb.Svg
    Friend Class GeneratorTextureBrush
        Inherits GoSvgGenerator
        Public Sub New()
            Me.TransformerType = GetType(System.Drawing.TextureBrush)
        End Sub

        Public Overrides Sub GenerateAttributes(ByVal obj As Object)
            MyBase.GenerateAttributes(obj)
            Dim brush As System.Drawing.TextureBrush = DirectCast(obj, System.Drawing.TextureBrush)
            Dim id As String = Me.Writer.FindShared(brush)
            If (id IsNot Nothing) Then
                Me.WriteAttrVal("fill", "url(#B" & id & ")")
            End If
        End Sub

        Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
            MyBase.GenerateDefinitions(obj)
            Dim brush As System.Drawing.TextureBrush = DirectCast(obj, System.Drawing.TextureBrush)
            Dim id As String = Me.Writer.FindShared(brush)
            ' Only a brush's first appearance emits a pattern, and later uses reuse its id.
            If (id Is Nothing) Then
                id = Me.Writer.MakeShared(brush)
                Dim image As System.Drawing.Image = brush.Image
                ' The image is defined first so that it gets a shared id to reference. Without
                ' one, the pattern is written empty.
                Me.Writer.DefineObject(image)
                Dim imageid As String = Me.Writer.FindShared(image)
                Me.WriteStartElement("pattern")
                Me.WriteAttrVal("id", "B" & id)
                Me.WriteAttrVal("patternUnits", "userSpaceOnUse")
                Me.WriteAttrVal("width", image.Size.Width)
                Me.WriteAttrVal("height", image.Size.Height)
                If (imageid IsNot Nothing) Then
                    Me.WriteStartElement("use")
                    Me.WriteAttrVal("xlink:href", "#S" & imageid)
                    Me.WriteEndElement()
                End If
                Me.WriteEndElement()
            End If
        End Sub
    End Class
End Namespace

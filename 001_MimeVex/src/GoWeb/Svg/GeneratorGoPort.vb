' Writes SVG for diagram ports and images in two passes, with each generator tied to its object
' type through TransformerType. In the definitions pass, a port drawn as an object that belongs to
' no layer has that object written once as a shared symbol, and an image of nonzero size is
' registered through Writer.DefineObject. In the body pass, each port or image emits a use element
' that refers to the shared definition by the name that Writer.FindShared returns. Definitions
' must therefore be generated before bodies, or the references will be missing.
Imports System.Xml
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Drawing.Printing

Namespace GoWeb.Svg
    Class GeneratorGoPort
        Inherits GoSvgGenerator
        Public Sub New()
            ' Ties this generator to GoPort objects.
            TransformerType = GetType(GoPort)
        End Sub
        Public Overloads Overrides Sub GenerateBody(ByVal obj As Object)
            Dim port As GoPort = CType(obj, GoPort)
            Dim portObject As GoObject
            portObject = port.PortObject
            MyBase.GenerateBody(obj)
            ' Only Object-style ports whose port object is in no layer get a use element; it
            ' places the shared symbol in the port's bounds.
            If port.Style = GoPortStyle.Object AndAlso portObject IsNot Nothing AndAlso portObject.Layer Is Nothing Then
                Dim r As RectangleF
                r = port.Bounds
                Dim [shared] As String
                [shared] = Me.Writer.FindShared(portObject)
                Me.WriteStartElement("use")
                Me.WriteAttrVal("x", r.X)
                Me.WriteAttrVal("y", r.Y)
                Me.WriteAttrVal("width", r.Width)
                Me.WriteAttrVal("height", r.Height)
                ' If no symbol was defined, the use element is still written but has no reference.
                If [shared] IsNot Nothing Then
                    Me.WriteAttrVal("xlink:href", "#S" + [shared])
                End If
                Me.WriteEndElement()
            End If
        End Sub
        Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
            MyBase.GenerateDefinitions(obj)
            Dim port As GoPort = CType(obj, GoPort)
            If port IsNot Nothing AndAlso port.Style = GoPortStyle.Object AndAlso port.PortObject IsNot Nothing AndAlso port.PortObject.Layer Is Nothing Then
                Dim portObject As GoObject
                portObject = port.PortObject
                ' Moves the port object itself to the origin, so its drawing lines up with the
                ' symbol's 0,0 viewBox.
                portObject.Position = New PointF(0, 0)
                ' Each port object gets only one symbol; later ports that share the object reuse
                ' its name.
                If Me.Writer.FindShared(portObject) Is Nothing Then
                    Dim iname As String
                    iname = Writer.MakeShared(portObject)
                    Me.WriteStartElement("symbol")
                    Me.WriteAttrVal("id", "S" + iname)
                    ' A viewBox of the object's size, with preserveAspectRatio set to none, lets
                    ' the use element stretch the symbol to the port; a 10 by 10 object in a 20 by
                    ' 5 port is scaled by 2 across and 0.5 down.
                    Me.WriteAttrVal("viewBox", "0 0 " + XmlConvert.ToString(portObject.Width) + " " + XmlConvert.ToString(portObject.Height))
                    Me.WriteAttrVal("preserveAspectRatio", "none")
                    Me.Writer.GenerateObject(portObject)
                    Me.WriteEndElement()
                End If
            End If
        End Sub
        Public Overrides Function SkipGeneration(ByVal obj As Object) As Boolean
            Dim port As GoPort = CType(obj, GoPort)
            ' A port that is invisible and has no cursor would produce nothing visible or
            ' interactive, so it is skipped.
            If port.Style = GoPortStyle.Invisible AndAlso port.GetCursorName(Me.View) Is Nothing Then
                Return True
            End If
            Return MyBase.SkipGeneration(obj)
        End Function
    End Class

    Class GeneratorGoImage
        Inherits GoSvgGenerator
        Public Sub New()
            TransformerType = GetType(GoImage)
        End Sub
        Public Overloads Overrides Sub GenerateBody(ByVal obj As Object)
            MyBase.GenerateBody(obj)
            Dim imageObject As GoImage = CType(obj, GoImage)
            Dim img As Image
            img = imageObject.Image
            ' Without a shared definition for the image, no use element is written.
            If img Is Nothing OrElse Me.Writer.FindShared(img) Is Nothing Then
                Return
            End If
            Dim iname As String
            iname = Me.Writer.FindShared(img)
            Dim r As RectangleF
            r = imageObject.Bounds
            Me.WriteStartElement("use")
            Dim xScale, yScale As Single
            ' The scale factors fit the image's pixel size to its bounds; a 100 by 50 image in 200
            ' by 50 bounds gives scale(2,1) after translating to the bounds' corner.
            xScale = r.Width / img.Width
            yScale = r.Height / img.Height
            Me.WriteAttrVal("transform", "translate(" + XmlConvert.ToString(r.X) + "," + XmlConvert.ToString(r.Y) + ") scale(" + XmlConvert.ToString(xScale) + "," + XmlConvert.ToString(yScale) + ")")
            If iname IsNot Nothing Then
                Me.WriteAttrVal("xlink:href", "#S" + iname)
            End If
            Me.WriteEndElement()
        End Sub
        Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
            MyBase.GenerateDefinitions(obj)
            Dim imageObject As GoImage = CType(obj, GoImage)
            ' An image with zero width or height is never defined, which also keeps the scale
            ' division in GenerateBody from running for it.
            If imageObject.Image IsNot Nothing AndAlso imageObject.Image.Width > 0 AndAlso imageObject.Image.Height > 0 Then
                Me.Writer.DefineObject(imageObject.Image)
            End If
        End Sub
    End Class
End Namespace

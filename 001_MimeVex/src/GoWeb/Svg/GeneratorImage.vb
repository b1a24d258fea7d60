Option Strict On
Option Explicit On
Imports System
Imports MimeVex.GoWeb.Geometry
Imports MimeVex.GoWeb

Namespace GoWeb.Svg
    Friend Class GeneratorImage
        Inherits GoSvgGenerator

        ' Constructor
        Public Sub New()
            Me.TransformerType = GetType(System.Drawing.Image)
        End Sub

        ' Override
        Public Overrides Sub GenerateDefinitions(ByVal obj As Object)
            ' Each Image will be written to the defs section
            MyBase.GenerateDefinitions(obj)

            Dim img As System.Drawing.Image = CType(obj, System.Drawing.Image)
            ' Each image is written to the definitions only once, and later uses share the id
            ' already made.
            If Me.Writer.FindShared(img) IsNot Nothing Then Return
            Dim iref As String = Me.Writer.MakeShared(img)

            ' Save the image as a PNG datastream
            Dim str As New System.IO.MemoryStream
            img.Save(str, System.Drawing.Imaging.ImageFormat.Png)
            ' MemoryStream.ToArray still returns the data after the stream is closed.
            str.Close()
            Dim buf As Byte() = str.ToArray()

            ' Convert the PNG datastream to Base 64
            Dim value As String = "data:image/png;base64," & Convert.ToBase64String(buf)

            ' Assign the Base 64 value to the new iRef
            WriteStartElement("symbol")
            ' The symbol id is the shared reference with an "S" prefix.
            WriteAttrVal("id", "S" & iref)
            WriteStartElement("image")
            ' Size is given in the image's own pixel dimensions.
            WriteAttrVal("width", img.Width)
            WriteAttrVal("height", img.Height)
            WriteAttrVal("xlink:href", value)
            WriteEndElement()
            WriteEndElement()

        End Sub
    End Class


End Namespace

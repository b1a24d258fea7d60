Imports MimeVex.Web.UI.XGrid.Foundation

Namespace Web.UI.XGrid.Components.Model
    ''' <summary>
    ''' Base for model components; both constructors only forward to Serializer.
    ''' </summary>
    Public MustInherit Class Component
        Inherits Serializer

        ''' <summary>
        ''' Default Constructor 
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Constructor overload allows a raw XML string to be passed in.
        ''' </summary>
        ''' <param name="xml">a raw XML string</param>
        ''' <param name="factory">Allows more control over how much of the XML loads</param>
        Protected Sub New(ByVal xml As String, ByVal factory As ISerializerFactory)
            ' Parsing and factory handling happen entirely in Serializer.
            MyBase.New(xml, factory)
        End Sub

    End Class
End Namespace

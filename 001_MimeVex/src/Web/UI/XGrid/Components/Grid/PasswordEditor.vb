Namespace Web.UI.XGrid.Components.Grid

    Public Class PasswordEditor
        Inherits Editor

        ' constructor reserved for internal use.
        Public Sub New()
            ' Passes the profile that GridRegistry holds for this type.
            MyBase.New(GridRegistry.Registrants(GetType(PasswordEditor)))
        End Sub

        ' constructor used by serialization code; builds the 
        ' object from XML.
        Public Sub New(ByVal Node As System.Xml.XmlNode)
            ' Passes the node to the base Editor constructor.
            MyBase.New(Node)
        End Sub
    End Class
End Namespace

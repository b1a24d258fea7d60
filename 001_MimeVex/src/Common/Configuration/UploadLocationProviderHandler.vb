' Configuration section handler that turns a config section's raw XML node into an
' UploadLocationProviderConfiguration, ignoring the parent and context arguments.
Imports System.Configuration
Imports System.Xml

Namespace Common.Configuration

Public Class UploadLocationProviderHandler

    Implements IConfigurationSectionHandler

    Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As System.Xml.XmlNode) As Object Implements System.Configuration.IConfigurationSectionHandler.Create
        Return New UploadLocationProviderConfiguration(section)
    End Function
End Class

End Namespace

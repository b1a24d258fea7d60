Imports System.Collections.Specialized
Imports System.Xml

Namespace Common.Configuration
    ''' <summary>
    ''' The upload location provider section: every attribute of the section element is a custom
    ''' setting; the "type" attribute names the provider: File (default), Memory, SqlClient, or the
    ''' assembly-qualified name of a class deriving UploadLocationProviderBase (Custom).
    ''' </summary>
    Public Class UploadLocationProviderConfiguration

        Private _customSettings As New NameValueCollection()
        Private _providerType As UploadLocationProviderType = UploadLocationProviderType.File
        Private _customProviderType As String

        Public Sub New(ByVal section As XmlNode)
            For Each attribute As XmlAttribute In section.Attributes
                _customSettings.Add(attribute.Name, attribute.Value)
            Next

            Dim typeName As String = _customSettings("type")
            If Not String.IsNullOrEmpty(typeName) Then
                If Array.Exists([Enum].GetNames(GetType(UploadLocationProviderType)), Function(n) String.Equals(n, typeName, StringComparison.OrdinalIgnoreCase)) Then
                    _providerType = CType([Enum].Parse(GetType(UploadLocationProviderType), typeName, True), UploadLocationProviderType)
                Else
                    _providerType = UploadLocationProviderType.Custom
                    _customProviderType = typeName
                End If
            End If
        End Sub

        Public ReadOnly Property CustomSettings() As NameValueCollection
            Get
                Return _customSettings
            End Get
        End Property

        Public ReadOnly Property ProviderType() As UploadLocationProviderType
            Get
                Return _providerType
            End Get
        End Property

        ''' <summary>The provider class for a Custom provider.</summary>
        Public ReadOnly Property CustomProviderType() As String
            Get
                Return _customProviderType
            End Get
        End Property
    End Class
End Namespace

Imports MimeVex.Common.Configuration

Namespace Common.Providers
    ''' <summary>
    ''' Base of the upload location providers: holds the configuration they were built from.
    ''' </summary>
    Public MustInherit Class UploadLocationProviderBase
        Implements IUploadLocationProvider

        Private _configuration As UploadLocationProviderConfiguration

        Public Sub New(ByVal configuration As UploadLocationProviderConfiguration)
            _configuration = configuration
        End Sub

        Public ReadOnly Property Configuration() As UploadLocationProviderConfiguration
            Get
                Return _configuration
            End Get
        End Property

        ''' <summary>
        ''' Turns an assembly-qualified type name into its Type; Nothing gives Nothing, an unknown
        ''' name throws.
        ''' </summary>
        Protected Shared Function GetTypeFromReference(ByVal reference As String) As Type
            If reference Is Nothing Then
                Return Nothing
            End If
            Return Type.GetType(reference, True)
        End Function

        Public MustOverride Function GetLocation(ByVal file As UploadedFile) As IUploadLocation Implements IUploadLocationProvider.GetLocation
    End Class
End Namespace

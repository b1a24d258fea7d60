' Returns the IUploadLocation to use for a given UploadedFile.
Namespace Common
    Public Interface IUploadLocationProvider
        Function GetLocation(ByVal file As UploadedFile) As IUploadLocation
    End Interface
End Namespace

' Produces a file name string for a given UploadedFile.
Namespace Common.Providers
    Public Interface ICustomFileNameGenerator
        Function GenerateFileName(ByVal file As UploadedFile) As String
    End Interface
End Namespace

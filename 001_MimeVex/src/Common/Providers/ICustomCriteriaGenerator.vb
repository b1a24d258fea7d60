' Produces a criteria string for a given UploadedFile.
Namespace Common.Providers
    Public Interface ICustomCriteriaGenerator
        Function GenerateCriteria(ByVal file As UploadedFile) As String
    End Interface
End Namespace

' Event data that carries the collection of files an upload produced.
Namespace Web.UI
Public Class UploadUploadedEventArgs
    Inherits EventArgs

    Public UploadedFiles As UploadedFileInfoCollection
End Class
End Namespace

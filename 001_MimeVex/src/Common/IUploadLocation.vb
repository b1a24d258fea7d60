' Stores one uploaded file by handing out input and output streams, releasing the output stream,
' or cancelling the upload.
Imports System.IO

Namespace Common
    Public Interface IUploadLocation
        Function GetInputStream() As Stream
        Function GetOutputStream() As Stream
        Sub ReleaseOutputStream()
        Sub CancelUpload()
    End Interface
End Namespace

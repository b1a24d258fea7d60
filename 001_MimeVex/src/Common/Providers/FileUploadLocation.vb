Imports System.IO

Namespace Common.Providers
    ''' <summary>
    ''' An upload location on disk: the file at the path the provider worked out.
    ''' </summary>
    Public Class FileUploadLocation
        Inherits UploadLocationBase

        Private _path As String

        Public Sub New(ByVal path As String)
            _path = path
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        Protected Overrides Function GetOutputStreamInternal() As Stream
            ' A generated name may hold sub-folders below the location.
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(_path))
            Return New FileStream(_path, FileMode.Create)
        End Function

        Protected Overrides Sub ReleaseOutputStreamInternal()
            _outputStream.Close()
        End Sub

        Protected Overrides Function GetInputStreamInternal() As Stream
            Return New FileStream(_path, FileMode.Open, FileAccess.Read)
        End Function

        Protected Overrides Sub CancelUploadInternal()
            If File.Exists(_path) Then
                File.Delete(_path)
            End If
        End Sub
    End Class
End Namespace

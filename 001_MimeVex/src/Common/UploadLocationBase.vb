' Enforces the call order for an upload target: GetOutputStream once, then ReleaseOutputStream
' once to complete the upload, and only after that GetInputStream. The state is a completion flag
' plus the stream that was handed out. Each public method checks this state before delegating to
' its protected Internal counterpart, which derived classes implement.
Imports System.IO

Namespace Common
Public MustInherit Class UploadLocationBase
    Implements IUploadLocation

    ''' <summary>
    ''' Set only by ReleaseOutputStream and never reset, so an instance handles a single upload.
    ''' </summary>
    Private _isComplete As Boolean = False

    ''' <summary>
    ''' Not Nothing only between GetOutputStream and a successful ReleaseOutputStream, and derived
    ''' classes can read it.
    ''' </summary>
    Protected _outputStream As Stream = Nothing

    ''' <summary>
    ''' If the upload has not completed and an output stream was requested, the output stream is
    ''' released first, which also marks the upload complete, before the derived cancel logic runs.
    ''' </summary>
    Public Sub CancelUpload() Implements IUploadLocation.CancelUpload
        If _isComplete = False AndAlso _outputStream IsNot Nothing Then
            ReleaseOutputStream()
        End If
        ' Runs even when no output stream was requested or the upload has already completed.
        CancelUploadInternal()
    End Sub

    Protected MustOverride Sub CancelUploadInternal()

    Public Function GetInputStream() As Stream Implements IUploadLocation.GetInputStream
        If _isComplete = False Then
            Throw New InvalidOperationException("Cannot call GetInputStream until after the upload has completed.")
        End If
        Return GetInputStreamInternal()
    End Function

    Protected MustOverride Function GetInputStreamInternal() As Stream

    Public Function GetOutputStream() As Stream Implements IUploadLocation.GetOutputStream
        If _outputStream IsNot Nothing Then
            Throw New InvalidOperationException("Cannot call GetOutputStream more than once.")
        ElseIf _isComplete = True Then
            Throw New InvalidOperationException("Cannot call GetOutputStream after the upload has completed.")
        End If

        _outputStream = GetOutputStreamInternal()

        Return _outputStream
    End Function

    Protected MustOverride Function GetOutputStreamInternal() As Stream

    Public Sub ReleaseOutputStream() Implements IUploadLocation.ReleaseOutputStream
        If _isComplete Then
            Throw New InvalidOperationException("Cannot call ReleaseOutputStream more than once.")
        ElseIf _outputStream Is Nothing Then
            Throw New InvalidOperationException("Cannot call ReleaseOutputStream until after GetOutputStream has been called.")
        End If

        ReleaseOutputStreamInternal()

        ' Cleared only after the derived release returns. If ReleaseOutputStreamInternal throws,
        ' the stream stays set and completion is not recorded, so the release can be tried again.
        _outputStream = Nothing
        _isComplete = True
    End Sub

    Protected MustOverride Sub ReleaseOutputStreamInternal()

End Class
End Namespace

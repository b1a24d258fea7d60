' Declares the fail-safe transfer delegate and its argument class. The argument class is a
' read-only record that the Friend constructor fills with the retry number, the restart marker and
' the exception that ended the attempt, and handlers can read these values but cannot change them.
Namespace Web.UI.Ftp
    Public Delegate Sub FailSafeTransferEventHandler(ByVal sender As Object, ByVal e As FailSafeTransferEventArgs)

    ''' <summary>
    ''' Carries one failed attempt of a fail-safe transfer: its number, the restart marker and the error.
    ''' </summary>
    Public Class FailSafeTransferEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Each field is assigned once here and never written again in this class.
        ''' </summary>
        Friend Sub New(ByVal retryNumber As Integer, ByVal restartMarker As Long, ByVal exception As Exception)
            Me.m_retryNumber = retryNumber
            Me.m_restartMarker = restartMarker
            Me.m_exception = exception
        End Sub

        Public ReadOnly Property RetryNumber() As Integer
            Get
                Return Me.m_retryNumber
            End Get
        End Property

        Public ReadOnly Property RestartMarker() As Long
            Get
                Return Me.m_restartMarker
            End Get
        End Property

        Public ReadOnly Property Exception() As Exception
            Get
                Return Me.m_exception
            End Get
        End Property

        Private m_retryNumber As Integer
        Private m_restartMarker As Long
        Private m_exception As Exception
    End Class
End Namespace

Namespace Web.UI.Ftp
	''' <summary>
	''' Handlers take MultiFileEventArgs as the second parameter, in the sender and args shape.
	''' </summary>
	Public Delegate Sub MultiFileEventHandler(ByVal sender As Object, ByVal e As MultiFileEventArgs)

    ''' <summary>
    ''' Carries the remote path of the file or directory a MultiFile operation has handled.
    ''' </summary>
    Public Class MultiFileEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal remotePath As String)
            Me.m_remotePath = remotePath
        End Sub

        Public ReadOnly Property RemotePath() As String
            Get
                Return Me.m_remotePath
            End Get
        End Property

        Private m_remotePath As String
    End Class
End Namespace

Namespace Web.UI.Ftp.Commands
    ''' <summary>
    ''' Represents the DELE command, which deletes a remote file.
    ''' </summary>
    Public Class DeleteCommand
        Inherits FtpCommand

        ''' <summary>
        ''' PathName stays Nothing until it is set.
        ''' </summary>
        Public Sub New()
            MyBase.New("DELE")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("DELE")
            ' The whole received line goes to ParseParameters, and its result becomes the path.
            Me.m_pathName = FtpCommand.ParseParameters(command)
        End Sub

        Public Overrides Function ToString() As String
            ' The base text, one space, the path, then lineTerminator. A Nothing path is written
            ' as empty, so the trailing space stays.
            Return MyBase.ToString & " " & Me.m_pathName & lineTerminator
        End Function

        Public Property PathName() As String
            Get
                Return Me.m_pathName
            End Get
            Set(ByVal value As String)
                Me.m_pathName = value
            End Set
        End Property

        Private m_pathName As String
    End Class
End Namespace

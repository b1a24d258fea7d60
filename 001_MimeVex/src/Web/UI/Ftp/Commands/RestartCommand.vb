Namespace Web.UI.Ftp.Commands
    ''' <summary>
    ''' Represents the REST command; the marker is the byte offset, written in decimal.
    ''' </summary>
    Public Class RestartCommand
        Inherits FtpCommand

        Public Sub New()
            MyBase.New("REST")
        End Sub

        ''' <summary>
        ''' For "REST 1024" plus CRLF, Marker becomes 1024. A missing argument throws FtpException
        ''' from ParseParameters, but non-numeric text throws Long.Parse's own exception.
        ''' </summary>
        Public Sub New(ByVal command As String)
            MyBase.New("REST")
            Me.m_marker = Long.Parse(FtpCommand.ParseParameters(command))
        End Sub

        ''' <summary>
        ''' A marker of 1024 gives "REST 1024" followed by CRLF. The default marker of 0 asks for a
        ''' transfer from the start.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return MyBase.ToString & " " & Me.m_marker & lineTerminator
        End Function

        Public Property Marker() As Long
            Get
                Return Me.m_marker
            End Get
            Set(ByVal value As Long)
                Me.m_marker = value
            End Set
        End Property

        Private m_marker As Long
    End Class
End Namespace

' Defines two FTP command types: SystemCommand builds SYST, and MakeDirectoryCommand builds MKD
' with a path. Each one produces its wire text in ToString by adding to FtpCommand's base text and
' ending with lineTerminator.
Option Strict On
Option Explicit On

Namespace Web.UI.Ftp.Commands

    Public Class SystemCommand
        Inherits FtpCommand

        Public Sub New()
            MyBase.New("SYST")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("SYST")
        End Sub

        Public Overrides Function ToString() As String

            Return MyBase.ToString + Me.lineTerminator
        End Function
    End Class

    Public Class MakeDirectoryCommand
        Inherits FtpCommand

        Public Sub New()
            MyBase.New("MKD")
        End Sub


        Public Sub New(ByVal command As String)
            MyBase.New("MKD")
            ' The path is taken from the full command text by FtpCommand.ParseParameters, so this
            ' overload rebuilds the command from that text.
            Me.m_pathName = FtpCommand.ParseParameters(command)
        End Sub

        Public Overrides Function ToString() As String

            ' A space separates the base text from the path. If no path is set, VB treats Nothing
            ' as empty and the line ends right after the space.
            Return MyBase.ToString + " " + Me.m_pathName + lineTerminator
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

' Represents the FTP NLST command, which asks for a list of names, and builds the line sent to the
' server with an optional path argument.
Option Explicit On
Option Strict On

Imports System.Text

Namespace Web.UI.Ftp.Commands
    Public Class NameListCommand
        Inherits FtpCommand

        Private m_pathName As String

        Public Sub New()
            MyBase.New("NLST")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("NLST")
            ' The optional argument parsed from a received command line becomes the path, so
            ' ToString can rebuild that line.
            m_pathName = FtpCommand.ParseOptionalParameters(command)
        End Sub

        Public Overrides Function ToString() As String
            ' Gets the network command for this command object.
            Dim builder As New StringBuilder()
            builder.Append(MyBase.ToString())
            ' A path of Nothing or empty gives the bare command and terminator; a path of pub adds
            ' a space and pub before the terminator.
            If (Not m_pathName Is Nothing) AndAlso (m_pathName.Length > 0) Then
                builder.Append(" ")
                builder.Append(m_pathName)
            End If
            builder.Append(FtpCommand.lineTerminator)
            Return builder.ToString()
        End Function

        Public Property PathName() As String
            Get
                Return m_pathName
            End Get
            Set(ByVal Value As String)
                m_pathName = Value
            End Set
        End Property

    End Class
End Namespace

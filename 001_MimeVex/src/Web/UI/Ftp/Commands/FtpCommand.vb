Imports System.Net

Namespace Web.UI.Ftp.Commands
    ''' <summary>
    ''' Base of the FTP commands: holds the verb, which ToString returns; each command appends
    ''' its arguments and the line terminator.
    ''' </summary>
    Public MustInherit Class FtpCommand

        Protected Const lineTerminator As String = vbCrLf

        Private commandValue As String

        Protected Sub New(ByVal command As String)
            Me.commandValue = command
        End Sub

        Public Overrides Function ToString() As String
            Return commandValue
        End Function

        Public Overridable Function ToTraceString() As String
            Return ToString()
        End Function

        ''' <summary>
        ''' Returns the text after the verb and one space, without the line terminator.
        ''' </summary>
        Protected Shared Function ParseParameters(ByVal command As String) As String
            Dim parameters As String = ParseOptionalParameters(command)
            If parameters Is Nothing Then
                Dim message As String = "The command has no parameters - " & command
                Ftp.Trace(message)
                Throw New FtpException(message)
            End If
            Return parameters
        End Function

        ''' <summary>
        ''' As ParseParameters, but returns Nothing when the command has no parameters.
        ''' </summary>
        Protected Shared Function ParseOptionalParameters(ByVal command As String) As String
            If command Is Nothing Then Return Nothing
            Dim text As String = command.TrimEnd(ControlChars.Cr, ControlChars.Lf)
            Dim separator As Integer = text.IndexOf(" "c)
            If separator < 0 OrElse separator = text.Length - 1 Then Return Nothing
            Return text.Substring(separator + 1)
        End Function

        ''' <summary>
        ''' Parses "h1,h2,h3,h4,p1,p2" into the address h1.h2.h3.h4 and the port p1 * 256 + p2.
        ''' </summary>
        Protected Friend Shared Function ParseHostPort(ByVal text As String) As IPEndPoint
            Dim parts() As String = text.Trim().Split(","c)
            If parts.Length <> 6 Then
                Dim message As String = "The host and port syntax is invalid - " & text
                Ftp.Trace(message)
                Throw New FtpException(message)
            End If
            Try
                Dim address As IPAddress = IPAddress.Parse(String.Join(".", parts, 0, 4))
                Dim port As Integer = Integer.Parse(parts(4).Trim()) * 256 + Integer.Parse(parts(5).Trim())
                Return New IPEndPoint(address, port)
            Catch ex As Exception
                Dim message As String = "The host and port syntax is invalid - " & text
                Ftp.Trace(message)
                Throw New FtpException(message, ex)
            End Try
        End Function

    End Class
End Namespace

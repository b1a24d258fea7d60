Imports System.IO

Imports MimeVex.Mail.Message.Parse

Namespace Mail.Pop3
Public Class QuickPop3
    Private messages_ As New POP3Messages
    ''' <summary>
    ''' Retrieve email from the quickpop3 object.
    ''' </summary>
    ''' <returns>POP3Messages object containing emails.</returns>
    Public Function Retrieve() As POP3Messages
        Return messages_
    End Function

    ''' <summary>
    ''' The QuickPOP3 object download all the messages from the server
    ''' and provide API to access the messages.
    ''' </summary>
    ''' <param name="server">The host address of the POP server.</param>
    ''' <param name="login">The login name.</param>
    ''' <param name="password">The password associated with the login name.</param>
    Public Sub New(ByVal server As String, ByVal login As String, ByVal password As String)
        ' Defaults: port 110, AuthMode.Degrade, and messages are left on the server.
        Me.New(server, 110, login, password, AuthMode.Degrade, False)
    End Sub

    ''' <summary>
    ''' Create a QuickPop3 object using the speicifed options.  This connects to
    ''' the remote POP3 server and downloads the messages locally to memory.
    ''' </summary>
    ''' <param name="server">The host address of the POP server.</param>
    ''' <param name="port">The port number to connect to.</param>
    ''' <param name="login">The login name.</param>
    ''' <param name="password">The password associated with the login name.</param>
    ''' <param name="mode">How to login the pop3 server.</param>
    ''' <param name="delete_messages">Specifiy if the messages should be deleted from the
    ''' server after they are downloaded.</param>
    Public Sub New(ByVal server As String, ByVal port As Integer, _
          ByVal login As String, ByVal password As String, _
          ByVal mode As AuthMode, ByVal delete_messages As Boolean)
        ' All downloading happens in the constructor, so a connect, login or download failure
        ' propagates and no object is produced.
        Dim p As New POP3
        p.Connect(server, port)
        p.Login(login, password, mode)

        Dim i As Integer = p.GetMessageCount()
        Dim x As Integer
        ' POP3 message numbers start at 1, hence x + 1; a count of 3 downloads messages 1, 2 and
        ' 3.
        For x = 0 To i - 1
            Dim memory As New MemoryStream()
            p.DownloadMessage((x + 1), memory)

            If delete_messages = True Then
                ' Each message is marked for deletion only after it has been downloaded; in POP3,
                ' DELE only marks a message and the server removes it at QUIT.
                p.DeleteMessage((x + 1))
            End If

            ' Rewind so that EmailMessage parses from the first byte.
            memory.Position = 0

            Dim email As New EmailMessage(memory)
            messages_.Add(email)
        Next ' for each message
        ' QUIT commits the deletions and closes the connection.
        p.Disconnect()
    End Sub 'New

End Class
End Namespace

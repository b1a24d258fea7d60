' Runs an FTP session over one command connection and one data connection, which live as long as
' the client and are shared with the directory, file and multi-file helpers built in the
' constructor. Connect must come first: it closes any earlier session, reads the greeting, then
' walks USER, PASS and ACCT until the server reports completion. Abort, GetRemoteStatus,
' GetRemoteSystemInfo and SendSiteCommand each send one command and turn a bad reply into
' FtpException. Every Begin overload ends by running one synchronous method through a private
' delegate's BeginInvoke, and the matching End method recovers that delegate to collect the
' result. Completion events are raised directly or marshalled through SynchronizingObject.
Namespace Web.UI.Ftp
    Public Class FtpClient
        Implements IDisposable

#Region "events"
        '''<Summary>
        '''Raised when the <see cref="FtpClient.BeginAbort"/> operation completes.
        '''</Summary>
        Public Event AbortCompleted As FtpOperationCompletedEventHandler

        '''<Summary>
        '''Raised when an FTP command is sent to the server or when a reply is received 
        '''from the server.
        '''</Summary>
        Public Event CommandTraced As CommandTracedEventHandler

        '''<Summary>
        '''Raised when the <see cref="FtpClient.BeginConnect"/> operation completes.
        '''</Summary>
        Public Event ConnectCompleted As FtpOperationCompletedEventHandler

        '''<Summary>
        '''Raised when the <see cref="FtpClient.BeginGetRemoteStatus"/> operation 
        '''completes.
        '''</Summary>
        Public Event GetRemoteStatusCompleted As FtpOperationCompletedEventHandler

        '''<Summary>
        '''Raised when the <see cref="FtpClient.BeginGetRemoteSystemInfo"/> operation 
        '''completes.
        '''</Summary>
        Public Event GetRemoteSystemInfoCompleted As FtpOperationCompletedEventHandler

        '''<Summary>
        '''Raised by <see cref="FtpClient.BeginSendQuoteCommand"/> when the command 
        '''completes.
        '''</Summary>
        Public Event QuoteCommandCompleted As FtpOperationCompletedEventHandler

        '''<Summary>
        '''Raised by <see cref="FtpClient.BeginSendSiteCommand"/> to notify the client
        '''when the command completes.
        '''</Summary>
        Public Event SiteCommandCompleted As FtpOperationCompletedEventHandler

#End Region

#Region "declare member variables"

        ''' <summary>
        ''' Default credentials for the Connect and BeginConnect overloads that take only a server
        ''' address; they go out through the normal USER and PASS steps like any other name and
        ''' password.
        ''' </summary>
        Private Const anonymousPassword As String = "me@my.com"
        Private Const anonymousUserName As String = "anonymous"
        ''' <summary>
        ''' Passed to TraceEntry and TraceExit so every traced entry and exit names this class.
        ''' </summary>
        Private Const className As String = "FtpClient"
        ''' <summary>
        ''' Applied to the command connection only while Disconnect sends QUIT and waits for its
        ''' reply; the caller's own send and receive timeouts are saved first and put back
        ''' afterwards.
        ''' </summary>
        Private Const commandReceiveTimeoutOnDisconnect As Integer = 1000
        Private Const commandSendTimeoutOnDisconnect As Integer = 1000

        '**********************************************************************
        '
        '   Several of the FTP operations require a command connection and a data 
        '   connection with the server. In general, the command connection receives 
        '   the commands and sends replies, while the data connection sends or 
        '   receives the data. The commands requiring both connections are:
        '
        '           APPE
        '           LIST
        '           NLST
        '           RETR
        '           STOR
        '           STOU
        '
        '**********************************************************************

        'command connection
        Private m_ftpCommandConnection As New FtpCommandConnection

        'data connection
        Private m_dataConnectionType As DataConnectionType = DataConnectionType.Auto
        ''' <summary>
        ''' Replaceable through the Friend FtpDataConnection property; Abort and Disconnect both
        ''' close it, and Disconnect does so even when the command connection is already down.
        ''' </summary>
        Private m_ftpDataConnection As New FtpDataConnection

        'remote objects
        Private m_multiFile As MultiFile
        Private m_remoteDirectory As RemoteDirectory
        Private m_remoteFile As RemoteFile

        ''' <summary>
        ''' Nothing by default, in which case completion events run on whichever worker thread
        ''' finished the operation; when set, each event is queued to it with BeginInvoke instead.
        ''' </summary>
        Private m_synchronizingObject As System.ComponentModel.ISynchronizeInvoke
#End Region

#Region "declare private delegated functions"

        ''' <summary>
        ''' Each delegate has the signature of one synchronous method, so its BeginInvoke takes that
        ''' method's arguments plus a callback and a state object, and its EndInvoke returns that
        ''' method's result or rethrows its exception.
        ''' </summary>
        Private Delegate Sub AbortCallback()
        Private Delegate Sub ConnectCallback(serverAddress As String, port As Integer, userName As String, password As String, accountInformation As String)
        Private Delegate Function GetRemoteStatusCallback() As String
        Private Delegate Function GetRemoteSystemInfoCallback() As String
        Private Delegate Function SendQuoteCommandCallback(command As String) As String
        Private Delegate Function SendSiteCommandCallback(arguments As String) As String

#End Region

#Region "constructors"

        Public Sub New()

            ShowNagDialog()

            ' Re-raises the command connection's trace events as this client's CommandTraced;
            ' Dispose removes the same handler.
            AddHandler m_ftpCommandConnection.CommandTraced, AddressOf OnCommandTraced

            'set remote objects
            m_remoteDirectory = New RemoteDirectory(Me)
            ' Each helper is built with this instance, and the read-only properties below hand out
            ' these same three objects for the client's lifetime.
            m_remoteFile = New RemoteFile(Me)
            m_multiFile = New MultiFile(Me)

        End Sub

#End Region

#Region "declare public methods"

        ''' <summary>
        ''' Sends ABOR, closes the data connection, and only then reads the reply, so the data
        ''' connection is already closed before the reply is read.
        ''' </summary>
        Public Sub Abort()
            Try
                TraceEntry(className, "Abort")

                'send the ABOR command
                Dim abortCommand As New Commands.AbortCommand()
                Me.m_ftpCommandConnection.Send(abortCommand)

                'disconnect the data connection just in case it was left open
                Me.m_ftpDataConnection.Disconnect()

                'receive the command reply from the server
                Dim commandReply As Commands.FtpCommandReply = Me.m_ftpCommandConnection.Receive
                ' Both accepted branches are empty, so a positive completion or a 426 reply falls
                ' out of the If and the method returns normally; any other reply throws
                ' FtpException carrying that reply.
                If commandReply.IsPositiveCompletionReply Then

                ElseIf commandReply.ReplyCode = 426 Then
                    'The server will send a reply 426 for the transfer and a reply 226
                    'for the ABOR command. I guess this really means the ABOR command 
                    'succeeded because abort reply 4-26 means the transfer did not complete
                    'and the reply code 226 indicates that the abort succeeded.
                Else
                    Dim errorMessage As String = "Failed to abort - " & commandReply.ToString
                    Trace(errorMessage)
                    Throw New FtpException(errorMessage, commandReply)
                End If

            Catch ex As Exception
                ' Like the other operations here, the exception is traced and rethrown, while
                ' Finally writes the exit trace on success and failure alike.
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Abort")
            End Try
        End Sub

        ''' <summary>
        ''' Default callback for BeginAbort; it only raises AbortCompleted, so a handler must still
        ''' call EndAbort with the result to learn whether Abort threw.
        ''' </summary>
        Private Sub AbortAsyncCallback(asyncResult As IAsyncResult)

            OnAbortCompleted(asyncResult)

        End Sub

        Public Function BeginAbort() As IAsyncResult

            Return BeginAbort(Nothing)

        End Function

        Public Function BeginAbort(stateObject As Object) As IAsyncResult

            Return BeginAbort(stateObject,
                AddressOf AbortAsyncCallback)

        End Function

        ''' <summary>
        ''' Runs Abort on a thread-pool thread through the delegate's BeginInvoke and returns the
        ''' handle EndAbort needs. Passing your own asyncCallback replaces the default one, so
        ''' AbortCompleted is then not raised.
        ''' </summary>
        Public Function BeginAbort(stateObject As Object, asyncCallback As AsyncCallback) As IAsyncResult

            Dim abortDelegate As AbortCallback
            abortDelegate = New AbortCallback(AddressOf Abort)
            Return abortDelegate.BeginInvoke(asyncCallback, stateObject)

        End Function

        ''' <summary>
        ''' Anonymous login on port 21; it routes through the four-argument overload and then on to
        ''' the one that supplies the default callback.
        ''' </summary>
        Public Function BeginConnect(serverAddress As String) As IAsyncResult

            Return BeginConnect(serverAddress, 21, _
                anonymousUserName, anonymousPassword)

        End Function

        Public Function BeginConnect(serverAddress As String, userName As String, password As String) As IAsyncResult

            Return BeginConnect(serverAddress, 21, _
                userName, password)

        End Function

        Public Function BeginConnect(serverAddress As String, port As Integer, _
                userName As String, password As String) As IAsyncResult

            ' CStr(Nothing) makes the fifth argument a String, which selects the
            ' accountInformation overload rather than the stateObject overload that has the same
            ' argument count.
            Return BeginConnect(serverAddress, port,
                userName, password,
                CStr(Nothing))

        End Function

        Public Function BeginConnect(serverAddress As String, userName As String, password As String, stateObject As Object) As IAsyncResult

            Return BeginConnect(serverAddress, 21, _
                userName, password, _
                stateObject)

        End Function

        ''' <summary>
        ''' Same argument count as the accountInformation overload below; a caller whose state
        ''' object is a String reaches that overload instead, so such a value needs CObj to land
        ''' here.
        ''' </summary>
        Public Function BeginConnect(serverAddress As String, port As Integer, _
                    userName As String, password As String, _
                    stateObject As Object) As IAsyncResult

            Return BeginConnect(serverAddress, port,
                userName, password,
                stateObject,
                AddressOf ConnectAsyncCallback)

        End Function

        Public Function BeginConnect(serverAddress As String, port As Integer, _
                    userName As String, password As String, _
                    accountInformation As String) As IAsyncResult

            ' CObj(Nothing) types the missing state so the overload taking both accountInformation
            ' and stateObject is chosen, and that one adds the default ConnectAsyncCallback.
            Return BeginConnect(serverAddress, port,
                userName, password,
                accountInformation,
                CObj(Nothing))

        End Function

        Public Function BeginConnect(serverAddress As String, userName As String, password As String, stateObject As Object, asyncCallback As AsyncCallback) As IAsyncResult

            Return BeginConnect(serverAddress, 21, _
                userName, password, _
                stateObject, asyncCallback)

        End Function

        ''' <summary>
        ''' Passes Nothing as account information, so if the server still wants more after USER and
        ''' PASS, Connect fails with a login-incomplete FtpException.
        ''' </summary>
        Public Function BeginConnect(serverAddress As String, port As Integer, _
        userName As String, password As String, stateObject As Object, asyncCallback As AsyncCallback) As IAsyncResult

            Dim connectDelegate As ConnectCallback
            connectDelegate = New ConnectCallback(AddressOf Connect)
            Return connectDelegate.BeginInvoke(serverAddress, port, userName, password, Nothing, asyncCallback, stateObject)

        End Function

        Public Function BeginConnect(serverAddress As String, port As Integer, _
                    userName As String, password As String, _
                    accountInformation As String, stateObject As Object) As IAsyncResult

            Return BeginConnect(serverAddress, port,
                userName, password,
                accountInformation, stateObject,
                AddressOf ConnectAsyncCallback)

        End Function

        ''' <summary>
        ''' Every BeginConnect overload ends here or in the overload above; both run Connect on a
        ''' worker thread and return the handle that EndConnect expects.
        ''' </summary>
        Public Function BeginConnect(serverAddress As String, port As Integer, _
            userName As String, password As String, _
            accountInformation As String, stateObject As Object, asyncCallback As AsyncCallback) As IAsyncResult

            Dim connectDelegate As ConnectCallback
            connectDelegate = New ConnectCallback(AddressOf Connect)
            Return connectDelegate.BeginInvoke(serverAddress, port, userName, password, accountInformation, asyncCallback, stateObject)

        End Function

        Public Function BeginGetRemoteStatus() As IAsyncResult

            Return BeginGetRemoteStatus(Nothing)

        End Function

        Public Function BeginGetRemoteStatus(stateObject As Object) As IAsyncResult

            Return BeginGetRemoteStatus(stateObject,
                AddressOf GetRemoteStatusAsyncCallback)

        End Function

        ''' <summary>
        ''' Runs GetRemoteStatus on a worker thread; the reply text is collected with
        ''' EndGetRemoteStatus, which also rethrows an FtpException from a failed STAT.
        ''' </summary>
        Public Function BeginGetRemoteStatus(stateObject As Object, asyncCallback As AsyncCallback) As IAsyncResult

            Dim getRemoteStatusDelegate As GetRemoteStatusCallback
            getRemoteStatusDelegate = New GetRemoteStatusCallback(AddressOf GetRemoteStatus)
            Return getRemoteStatusDelegate.BeginInvoke(asyncCallback, stateObject)

        End Function

        Public Function BeginGetRemoteSystemInfo() As IAsyncResult

            Return BeginGetRemoteSystemInfo(Nothing)

        End Function

        Public Function BeginGetRemoteSystemInfo(stateObject As Object) As IAsyncResult

            Return BeginGetRemoteSystemInfo(stateObject,
                AddressOf GetRemoteSystemInfoAsyncCallback)

        End Function

        ''' <summary>
        ''' Runs GetRemoteSystemInfo on a worker thread; EndGetRemoteSystemInfo returns its reply
        ''' text or rethrows its exception.
        ''' </summary>
        Public Function BeginGetRemoteSystemInfo(stateObject As Object, asyncCallback As AsyncCallback) As IAsyncResult

            Dim getRemoteSystemInfoDelegate As GetRemoteSystemInfoCallback
            getRemoteSystemInfoDelegate = New GetRemoteSystemInfoCallback(AddressOf GetRemoteSystemInfo)
            Return getRemoteSystemInfoDelegate.BeginInvoke(asyncCallback, stateObject)

        End Function

        Public Function BeginSendQuoteCommand(command As String) As IAsyncResult

            ' CObj(Nothing) gives the missing state object an explicit type; the next overload
            ' then adds the callback that raises QuoteCommandCompleted.
            Return BeginSendQuoteCommand(command,
                CObj(Nothing))

        End Function

        Public Function BeginSendQuoteCommand(command As String, stateObject As Object) As IAsyncResult

            Return BeginSendQuoteCommand(command, stateObject,
                AddressOf SendQuoteCommandAsyncCallback)

        End Function

        ''' <summary>
        ''' Runs SendQuoteCommand on a worker thread with the raw command text; EndSendQuoteCommand
        ''' returns the reply string.
        ''' </summary>
        Public Function BeginSendQuoteCommand(command As String, stateObject As Object, asyncCallback As AsyncCallback) As IAsyncResult

            Dim sendQuoteCommandDelegate As SendQuoteCommandCallback
            sendQuoteCommandDelegate = New SendQuoteCommandCallback(AddressOf SendQuoteCommand)
            Return sendQuoteCommandDelegate.BeginInvoke(command, asyncCallback, stateObject)

        End Function

        Public Function BeginSendSiteCommand(arguments As String) As IAsyncResult

            Return BeginSendSiteCommand(arguments,
                CObj(Nothing))

        End Function

        Public Function BeginSendSiteCommand(arguments As String, stateObject As Object) As IAsyncResult

            Return BeginSendSiteCommand(arguments, stateObject,
                AddressOf SendSiteCommandAsyncCallback)

        End Function

        ''' <summary>
        ''' Runs SendSiteCommand on a worker thread; EndSendSiteCommand returns the reply text or
        ''' rethrows the FtpException raised for a non-completion reply.
        ''' </summary>
        Public Function BeginSendSiteCommand(arguments As String, stateObject As Object, asyncCallback As AsyncCallback) As IAsyncResult

            Dim sendSiteCommandDelegate As SendSiteCommandCallback
            sendSiteCommandDelegate = New SendSiteCommandCallback(AddressOf SendSiteCommand)
            Return sendSiteCommandDelegate.BeginInvoke(arguments, asyncCallback, stateObject)

        End Function

        ''' <summary>
        ''' Anonymous login on port 21; only the server address is written to the entry trace.
        ''' </summary>
        Public Sub Connect(serverAddress As String)
            Try
                TraceEntry(className, "Connect", serverAddress)

                Connect(serverAddress, _
                    21, _
                    anonymousUserName, anonymousPassword)

            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Connect")
            End Try
        End Sub

        Public Sub Connect(serverAddress As String, userName As String, password As String)
            Try
                ' The trace receives Nothing in the password position, so the password never
                ' appears in traced output.
                TraceEntry(className, "Connect", serverAddress, userName, Nothing)

                Connect(serverAddress,
                    21,
                    userName, password)

            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Connect")
            End Try
        End Sub

        Public Sub Connect(serverAddress As String, port As Integer, _
                    userName As String, password As String)
            Try
                TraceEntry(className, "Connect", serverAddress, port, _
                    userName, Nothing)

                ' No account information is passed, so this login must finish after USER or PASS
                ' or it fails as incomplete.
                Connect(serverAddress, port, _
                    userName, password, _
                    CStr(Nothing))

            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Connect")
            End Try
        End Sub

        Public Sub Connect(serverAddress As String, port As Integer, _
                    userName As String, password As String, _
                    accountInformation As String)
            Try
                ' Again Nothing goes to the trace where the password would be. The full login runs
                ' below: the Disconnect call first closes any earlier session, so the same
                ' instance can be connected again.
                TraceEntry(className, "Connect", serverAddress, port, _
                    userName, CStr(Nothing), accountInformation)

                'make sure the connection has been closed
                Disconnect()

                'establish a connection with the FTP server
                m_ftpCommandConnection.Connect(serverAddress, port)

                'receive the welcome greeting
                Dim commandReply As Commands.FtpCommandReply = m_ftpCommandConnection.Receive()
                ' A positive preliminary greeting is followed by a second reply, so that second
                ' reply is the one checked for completion.
                If commandReply.IsPositivePreliminaryReply Then

                    'receive the command reply
                    commandReply = m_ftpCommandConnection.Receive()
                End If
                ' The greeting must end as positive completion; throwing here lands in the Catch
                ' below, which disconnects before rethrowing.
                If Not commandReply.IsPositiveCompletionReply Then
                    Dim errorMessage As String = "Failed to connect - " & commandReply.ToString
                    Trace(errorMessage)
                    Throw New FtpException(errorMessage, commandReply)
                End If

                'send the user name
                If userName IsNot Nothing Then
                    Dim userNameCommand As New Commands.UserNameCommand()
                    userNameCommand.UserName = userName
                    Me.m_ftpCommandConnection.Send(userNameCommand)

                    commandReply = Me.m_ftpCommandConnection.Receive
                    ' USER may be answered with completion, meaning no password is needed, or with
                    ' an intermediate reply, meaning more login data is wanted; any other reply
                    ' fails the login.
                    If Not commandReply.IsPositiveIntermediateReply AndAlso _
                            Not commandReply.IsPositiveCompletionReply Then
                        Dim errorMessage As String = "User name error - " & commandReply.ToString
                        Trace(errorMessage)
                        Throw New FtpException(errorMessage, commandReply)
                    End If
                End If
                ' When userName is Nothing, commandReply is still the greeting, which already
                ' passed the completion check above, so the method returns here without sending
                ' USER, PASS or ACCT.
                If commandReply.IsPositiveCompletionReply Then

                    Exit Sub
                End If

                'send the password
                If password IsNot Nothing Then
                    Dim passwordCommand As New Commands.PasswordCommand()
                    passwordCommand.Password = password
                    Me.m_ftpCommandConnection.Send(passwordCommand)

                    commandReply = Me.m_ftpCommandConnection.Receive
                    ' PASS follows the same rule as USER: completion ends the login at the next
                    ' check, intermediate asks for account information, and anything else throws.
                    If Not commandReply.IsPositiveIntermediateReply AndAlso _
                            Not commandReply.IsPositiveCompletionReply Then
                        Dim errorMessage As String = "Password error - " & commandReply.ToString
                        Trace(errorMessage)
                        Throw New FtpException(errorMessage, commandReply)
                    End If
                End If
                ' Example: USER answered 331 and password is Nothing, so PASS is skipped, this
                ' check fails, and with no account information the Else below throws Login
                ' incomplete.
                If commandReply.IsPositiveCompletionReply Then

                    Exit Sub
                End If

                'send the account information
                If accountInformation IsNot Nothing Then
                    Dim accountCommand As New Commands.AccountCommand()
                    accountCommand.AccountInformation = accountInformation
                    Me.m_ftpCommandConnection.Send(accountCommand)

                    commandReply = Me.m_ftpCommandConnection.Receive
                    ' ACCT must finish the login outright; an intermediate reply is treated as an
                    ' error here, unlike after USER and PASS.
                    If commandReply.IsPositiveCompletionReply Then

                    Else
                        Dim errorMessage As String = "Account error - " & commandReply.ToString
                        Trace(errorMessage)
                        Throw New FtpException(errorMessage, commandReply)
                    End If
                Else
                    ' Reached when the server's last reply was intermediate but no account
                    ' information was given, so the login cannot go further.
                    Dim errorMessage As String = "Login incomplete - " & commandReply.ToString
                    Trace(errorMessage)
                    Throw New FtpException(errorMessage, commandReply)
                End If

            Catch ex As Exception
                ' Every failure, including the FtpExceptions thrown above, closes both connections
                ' before rethrowing, so a failed Connect leaves the instance disconnected.
                Trace(ex)

                'disconnect from the FTP server
                Disconnect()
                Throw ex
            Finally
                TraceExit(className, "Connect")
            End Try
        End Sub

        ''' <summary>
        ''' Default callback for BeginConnect; it raises ConnectCompleted, and the handler must call
        ''' EndConnect to see whether the login threw.
        ''' </summary>
        Private Sub ConnectAsyncCallback(asyncResult As IAsyncResult)

            OnConnectCompleted(asyncResult)

        End Sub

        '''<Summary>
        '''Disconnect from the FTP server.
        '''</Summary>
        Public Sub Disconnect()
            Try
                TraceEntry(className, "Disconnect")

                ' QUIT is sent only over a live command connection; otherwise the method just
                ' traces and still closes the data connection below.
                If Me.m_ftpCommandConnection.Connected = True Then

                    '*******************************************************************
                    '   Some FTP servers do not respond very well if the command
                    '   connection is closed improperly. With some FTP servers closing
                    '   improperly can leave sockets open or files open because streams
                    '   were not closed.
                    '
                    '   The proper way to close a command connection is to send the 
                    '   QUIT command and receive the response. The SendTimeout and 
                    '   ReceiveTimeout must be changed after the TCP connection has been
                    '   established since they are copied to child connections (ie, the
                    '   data connection is based off the command connection). Otherwise
                    '   the default send and receive timeouts will be used.
                    '
                    '   The application will normally receive the reply from the server
                    '   immediately after sending the QUIT command. After a timeout,
                    '   assume something bad happened, so terminate the command 
                    '   connection.
                    '
                    '*******************************************************************

                    'use a temporary variable so the user settings don't get disturbed
                    Dim savedCommandSendTimeout As Integer = Me.m_ftpCommandConnection.SendTimeout
                    Dim savedCommandReceiveTimeout As Integer = Me.m_ftpCommandConnection.ReceiveTimeout
                    Try
                        'send the QUIT command
                        Dim quitCommand As New Commands.QuitCommand()

                        ' The short timeouts bound how long a silent server can hold up Disconnect
                        ' during QUIT and its reply.
                        Me.m_ftpCommandConnection.SendTimeout = commandSendTimeoutOnDisconnect
                        Me.m_ftpCommandConnection.ReceiveTimeout = commandReceiveTimeoutOnDisconnect

                        Me.m_ftpCommandConnection.Send(quitCommand)

                        'receive the command reply, but don't check it
                        Me.m_ftpCommandConnection.Receive()
                    Catch ex As Exception
                        ' A failed QUIT is only traced, so the timeouts are still restored and the
                        ' connection still closed.
                        Trace("Failed to quit - " & ex.ToString)
                    End Try

                    'set the timeouts back to user settings
                    Me.m_ftpCommandConnection.SendTimeout = savedCommandSendTimeout
                    ' Restored before closing, so CommandSendTimeout and CommandReceiveTimeout
                    ' read back the caller's values after Disconnect, not the disconnect timeouts.
                    Me.m_ftpCommandConnection.ReceiveTimeout = savedCommandReceiveTimeout

                    Me.m_ftpCommandConnection.Disconnect()
                Else
                    Trace("Not connected")
                End If

                ' Runs whether or not the command connection was open, so the data connection is
                ' closed even after the command connection has already dropped.
                Me.m_ftpDataConnection.Disconnect()
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "Disconnect")
            End Try
        End Sub

        '''<Summary>
        '''Dispose of the instance.
        '''</Summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            ' Ends the session before detaching, so a Using block logs out and closes both
            ' connections; after the handler is removed, trace events are no longer forwarded.
            Disconnect()

            RemoveHandler m_ftpCommandConnection.CommandTraced, AddressOf OnCommandTraced

        End Sub

        ''' <summary>
        ''' Builds a one-use client, logs in on port 21, sets the transfer mode on its RemoteFile
        ''' helper and downloads one file; the Using block disposes, and so disconnects, the client
        ''' even when Connect or Download throws.
        ''' </summary>
        Public Shared Sub Download(serverAddress As String, userName As String, password As String, _
                transferMode As TransferMode, sourcePathName As String, destinationPathName As String)
            Using client As New FtpClient()

                client.Connect(serverAddress, userName, password)
                client.RemoteFile.TransferMode = transferMode

                client.RemoteFile.Download(sourcePathName, destinationPathName)

            End Using
        End Sub

        Public Sub EndAbort(asyncResult As IAsyncResult)
            ' The handle must come from BeginAbort: the cast to the runtime's AsyncResult recovers
            ' the delegate that ran Abort, and its EndInvoke waits for it and rethrows any
            ' exception it raised. A handle from another source fails the cast.
            Dim abortDelegate As AbortCallback = DirectCast( _
                DirectCast(asyncResult, Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, _
                AbortCallback)
            abortDelegate.EndInvoke(asyncResult)
        End Sub

        Public Sub EndConnect(asyncResult As IAsyncResult)
            ' Same recovery as EndAbort; the handle must come from a BeginConnect overload, and a
            ' failed login surfaces here as the exception Connect threw.
            Dim connectDelegate As ConnectCallback = DirectCast( _
                DirectCast(asyncResult, Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, _
                ConnectCallback)
            connectDelegate.EndInvoke(asyncResult)
        End Sub

        Public Function EndGetRemoteStatus(asyncResult As IAsyncResult) As String
            ' Blocks until GetRemoteStatus finishes and returns its reply text; the handle must
            ' come from BeginGetRemoteStatus.
            Dim getRemoteStatusDelegate As GetRemoteStatusCallback = DirectCast( _
                DirectCast(asyncResult, Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, _
                GetRemoteStatusCallback)
            Return getRemoteStatusDelegate.EndInvoke(asyncResult)
        End Function

        Public Function EndGetRemoteSystemInfo(asyncResult As IAsyncResult) As String
            Dim getRemoteSystemInfoDelegate As GetRemoteSystemInfoCallback = DirectCast( _
                DirectCast(asyncResult, Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, _
                GetRemoteSystemInfoCallback)
            Return getRemoteSystemInfoDelegate.EndInvoke(asyncResult)
        End Function

        Public Function EndSendQuoteCommand(asyncResult As IAsyncResult) As String
            ' Returns the raw reply string from SendQuoteCommand; the handle must come from
            ' BeginSendQuoteCommand.
            Dim sendQuoteCommandDelegate As SendQuoteCommandCallback = DirectCast( _
                DirectCast(asyncResult, Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, _
                SendQuoteCommandCallback)
            Return sendQuoteCommandDelegate.EndInvoke(asyncResult)
        End Function

        Public Function EndSendSiteCommand(asyncResult As IAsyncResult) As String
            Dim sendSiteCommandDelegate As SendSiteCommandCallback = DirectCast( _
                DirectCast(asyncResult, Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, _
                SendSiteCommandCallback)
            Return sendSiteCommandDelegate.EndInvoke(asyncResult)
        End Function

        '''<Summary>
        '''Sends the STAT command to the server and retrieves the response.
        '''</Summary>
        Public Function GetRemoteStatus() As String
            ' Declared outside Try so the Finally trace can report it; it stays Nothing when the
            ' send or the reply check fails.
            Dim remoteStatus As String = Nothing
            Try
                TraceEntry(className, "GetRemoteStatus")

                Dim statusCommand As New Commands.StatusCommand()
                Me.m_ftpCommandConnection.Send(statusCommand)

                Dim commandReply As Commands.FtpCommandReply = Me.m_ftpCommandConnection.Receive
                ' The colon after End If starts a separate statement, so the reply text is stored
                ' only once a completion reply has passed this check.
                If Not commandReply.IsPositiveCompletionReply Then
                    Dim errorMessage As String = "Failed to get status - " & commandReply.ToString
                    Trace(errorMessage)
                    Throw New FtpException(errorMessage, commandReply)
                End If : remoteStatus = commandReply.Text

                Return remoteStatus
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "GetRemoteStatus", remoteStatus)
            End Try
        End Function

        Private Sub GetRemoteStatusAsyncCallback(asyncResult As IAsyncResult)

            OnGetRemoteStatusCompleted(asyncResult)

        End Sub

        '''<Summary>
        '''Sends the SYST command to the server and retrieves the response.
        '''</Summary>
        '''<Remarks>
        '''When SITE commands are being sent, check the SYST string and adjust
        '''accordingly. The text sent with the SITE command are FTP server 
        '''specific.
        '''</Remarks>
        Public Function GetRemoteSystemInfo() As String
            ' Declared outside Try so the exit trace can show the SYST reply text, or Nothing when
            ' the command failed.
            Dim remoteSystemInfo As String = Nothing
            Try
                TraceEntry(className, "GetRemoteSystemInfo")

                Dim systemCommand As New Commands.SystemCommand()
                Me.m_ftpCommandConnection.Send(systemCommand)

                Dim commandReply As Commands.FtpCommandReply = Me.m_ftpCommandConnection.Receive()
                ' Only a completion reply yields text; anything else becomes an FtpException that
                ' keeps the reply for the caller.
                If Not commandReply.IsPositiveCompletionReply Then
                    Dim errorMessage As String = "Failed to get system information - " & commandReply.ToString
                    Trace(errorMessage)
                    Throw New FtpException(errorMessage, commandReply)
                End If : remoteSystemInfo = commandReply.Text

                Return remoteSystemInfo
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "GetRemoteSystemInfo", remoteSystemInfo)
            End Try
        End Function

        Private Sub GetRemoteSystemInfoAsyncCallback(asyncResult As IAsyncResult)

            OnGetRemoteSystemInfoCompleted(asyncResult)

        End Sub

#End Region

#Region "declare private methods/events"

        Private Sub OnAbortCompleted(asyncResult As IAsyncResult)

            ' AbortCompletedEvent is the backing delegate Visual Basic creates for the event and
            ' is Nothing while no handler is attached, so nothing is raised then. With a
            ' synchronizing object the handlers are queued onto its thread and this worker thread
            ' does not wait; otherwise they run here on the worker thread.
            If AbortCompletedEvent IsNot Nothing Then
                If Me.m_synchronizingObject IsNot Nothing Then
                    Me.m_synchronizingObject.BeginInvoke( _
                        AbortCompletedEvent, _
                        New Object() {Me, _
                            New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    AbortCompletedEvent.Invoke(Me, _
                        New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If

        End Sub

        ''' <summary>
        ''' Passes the original sender through, so handlers see the command connection as sender
        ''' rather than this client.
        ''' </summary>
        Private Sub OnCommandTraced(sender As Object, e As CommandTracedEventArgs)
            RaiseEvent CommandTraced(sender, e)
        End Sub

        Private Sub OnConnectCompleted(asyncResult As IAsyncResult)

            ' Same dispatch as OnAbortCompleted; the event args carry the IAsyncResult so a
            ' handler can pass it to EndConnect.
            If ConnectCompletedEvent IsNot Nothing Then
                If Me.m_synchronizingObject IsNot Nothing Then
                    Me.m_synchronizingObject.BeginInvoke( _
                        ConnectCompletedEvent, _
                        New Object() {Me, _
                            New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    ConnectCompletedEvent.Invoke(Me, _
                        New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If

        End Sub

        Private Sub OnGetRemoteStatusCompleted(asyncResult As IAsyncResult)

            ' Same dispatch as OnAbortCompleted, for STAT completion; handlers get the reply
            ' through EndGetRemoteStatus.
            If GetRemoteStatusCompletedEvent IsNot Nothing Then
                If Me.m_synchronizingObject IsNot Nothing Then
                    Me.m_synchronizingObject.BeginInvoke( _
                        GetRemoteStatusCompletedEvent, _
                        New Object() {Me, _
                            New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    GetRemoteStatusCompletedEvent.Invoke(Me, _
                        New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If

        End Sub

        Private Sub OnGetRemoteSystemInfoCompleted(asyncResult As IAsyncResult)

            ' Same dispatch as OnAbortCompleted, for SYST completion.
            If GetRemoteSystemInfoCompletedEvent IsNot Nothing Then
                If Me.m_synchronizingObject IsNot Nothing Then
                    Me.m_synchronizingObject.BeginInvoke( _
                        GetRemoteSystemInfoCompletedEvent, _
                        New Object() {Me, _
                            New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    GetRemoteSystemInfoCompletedEvent.Invoke(Me, _
                        New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If

        End Sub

        Private Sub OnSendQuoteCommandCompleted(asyncResult As IAsyncResult)

            ' Same dispatch as OnAbortCompleted; handlers call EndSendQuoteCommand on the carried
            ' IAsyncResult to read the reply.
            If QuoteCommandCompletedEvent IsNot Nothing Then
                If Me.m_synchronizingObject IsNot Nothing Then
                    Me.m_synchronizingObject.BeginInvoke( _
                        QuoteCommandCompletedEvent, _
                        New Object() {Me, _
                            New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    QuoteCommandCompletedEvent.Invoke(Me, _
                        New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If

        End Sub

        Private Sub OnSendSiteCommandCompleted(asyncResult As IAsyncResult)

            ' Same dispatch as OnAbortCompleted, for SITE completion.
            If SiteCommandCompletedEvent IsNot Nothing Then
                If Me.m_synchronizingObject IsNot Nothing Then
                    Me.m_synchronizingObject.BeginInvoke( _
                        SiteCommandCompletedEvent, _
                        New Object() {Me, _
                            New FtpOperationCompletedEventArgs(asyncResult)})
                Else
                    SiteCommandCompletedEvent.Invoke(Me, _
                        New FtpOperationCompletedEventArgs(asyncResult))
                End If
            End If

        End Sub

        '''<Summary>
        '''Sends an FTP command and retrieves the reply.
        '''</Summary>
        Public Function SendQuoteCommand(ByVal command As String) As String
            ' Kept outside Try so the exit trace reports the reply, or Nothing if sending failed.
            Dim commandReply As String = Nothing
            Try
                TraceEntry(className, "SendQuoteCommand", command)

                ' The caller's text goes out as given, not wrapped in a command object, and this
                ' method does not inspect the reply's code, unlike the other operations that throw
                ' FtpException on a bad reply.
                Me.m_ftpCommandConnection.Send(command, CStr(Nothing))
                commandReply = Me.m_ftpCommandConnection.ReceiveCommandReplyString()

                Return commandReply
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "SendQuoteCommand", commandReply)
            End Try
        End Function

        ''' <summary>
        ''' Default callback for BeginSendQuoteCommand; it raises QuoteCommandCompleted.
        ''' </summary>
        Private Sub SendQuoteCommandAsyncCallback(asyncResult As IAsyncResult)

            OnSendQuoteCommandCompleted(asyncResult)

        End Sub

        '''<Summary>
        '''Sends the SITE command to the server.
        '''</Summary>
        Public Function SendSiteCommand(arguments As String) As String
            Dim remoteSystemInfo As String = Nothing
            Try
                TraceEntry(className, "SendSiteCommand", arguments)

                Dim siteCommand As New Commands.SiteCommand()
                siteCommand.Arguments = arguments

                Me.m_ftpCommandConnection.Send(siteCommand)

                Dim commandReply As Commands.FtpCommandReply = Me.m_ftpCommandConnection.Receive()
                ' Only a completion reply returns text; any other reply throws FtpException
                ' carrying it.
                If Not commandReply.IsPositiveCompletionReply Then
                    Dim errorMessage As String = "Failed to get execute site command - " & commandReply.ToString
                    Trace(errorMessage)
                    Throw New FtpException(errorMessage, commandReply)
                End If : remoteSystemInfo = commandReply.Text

                Return remoteSystemInfo
            Catch ex As Exception
                Trace(ex)
                Throw ex
            Finally
                TraceExit(className, "SendSiteCommand", remoteSystemInfo)
            End Try
        End Function

        ''' <summary>
        ''' Default callback for BeginSendSiteCommand; it raises SiteCommandCompleted.
        ''' </summary>
        Private Sub SendSiteCommandAsyncCallback(asyncResult As IAsyncResult)

            OnSendSiteCommandCompleted(asyncResult)

        End Sub

        ''' <summary>
        ''' Mirror of Download: logs in on port 21, sets the transfer mode and uploads one file, and
        ''' the Using block disconnects the client on every path.
        ''' </summary>
        Public Shared Sub Upload(serverAddress As String, userName As String, password As String, _
                transferMode As TransferMode, sourcePathName As String, destinationPathName As String)
            Using client As New FtpClient()

                client.Connect(serverAddress, userName, password)
                client.RemoteFile.TransferMode = transferMode

                client.RemoteFile.Upload(sourcePathName, destinationPathName)

            End Using
        End Sub

#End Region

#Region "declare public properties"

        '''<Summary>
        '''Gets or sets the maximum time before a response is received for
        '''commands sent on the command connection.
        '''</Summary>
        Public Property CommandReceiveTimeout() As Integer
            Get
                ' Passes straight through to the command connection; Disconnect overrides it
                ' briefly for QUIT and then puts it back.
                Return Me.m_ftpCommandConnection.ReceiveTimeout
            End Get
            Set(Value As Integer)
                Me.m_ftpCommandConnection.ReceiveTimeout = Value
            End Set
        End Property

        '''<Summary>
        '''Gets or sets the maximum time the client waits when sending an FTP command.
        '''</Summary>
        Public Property CommandSendTimeout() As Integer
            Get
                Return Me.m_ftpCommandConnection.SendTimeout
            End Get
            Set(Value As Integer)
                Me.m_ftpCommandConnection.SendTimeout = Value
            End Set
        End Property

        '''<Summary>
        '''Gets a value indicating if a connection has been established.
        '''</Summary>
        Public ReadOnly Property Connected() As Boolean
            Get
                ' Also checks the field for Nothing, although the constructor always creates the
                ' command connection.
                Return (m_ftpCommandConnection IsNot Nothing AndAlso _
                    m_ftpCommandConnection.Connected = True)
            End Get
        End Property

        '''<Summary>
        '''Gets or sets the type of connection to use for data transfer.
        '''</Summary>
        Public Property DataConnectionType() As DataConnectionType
            Get
                Return Me.m_dataConnectionType
            End Get
            Set(Value As DataConnectionType)
                ' Only stored here, and written to the trace when tracing is enabled.
                Me.m_dataConnectionType = Value
                If Ftp.TraceEnabled Then Ftp.Trace("Data connection type: " & Me.m_dataConnectionType.ToString)
            End Set
        End Property

        '''<Summary>
        '''Gets or sets the maximum time before a reponse is received for
        ''' commands sent on the data connection.
        '''</Summary>
        Public Property DataReceiveTimeout() As Integer
            Get
                ' Passes straight through to the current data connection, so it follows whichever
                ' instance the FtpDataConnection property holds.
                Return m_ftpDataConnection.ReceiveTimeout
            End Get
            Set(Value As Integer)
                m_ftpDataConnection.ReceiveTimeout = Value
            End Set
        End Property

        Public Property DataSendTimeout() As Integer
            Get
                Return m_ftpDataConnection.SendTimeout
            End Get
            Set(Value As Integer)
                m_ftpDataConnection.SendTimeout = Value
            End Set
        End Property

        '''<Summary>
        '''Gets the command connection.
        '''</Summary>
        Public ReadOnly Property FtpCommandConnection() As FtpCommandConnection
            Get
                ' Hands out the live command connection itself, so commands sent on it directly
                ' skip this class's reply checks and traces.
                Return Me.m_ftpCommandConnection
            End Get
        End Property

        '''<Summary>
        '''Gets or sets the data connection.
        '''</Summary>
        Friend Property FtpDataConnection() As FtpDataConnection
            Get
                Return m_ftpDataConnection
            End Get
            Set(Value As FtpDataConnection)
                ' SynchronizingObject is copied into the data connection only when that property
                ' is set, so a connection assigned here afterwards keeps its own setting.
                m_ftpDataConnection = Value
            End Set
        End Property

        '''<Summary>
        '''Gets an object representing a collection of remote files on the FTP 
        '''server.
        '''</Summary>
        Public ReadOnly Property MultiFile() As MultiFile
            Get
                Return Me.m_multiFile
            End Get
        End Property

        '''<Summary>
        '''Gets or sets the proxy settings.
        '''</Summary>
        Public Property ProxySettings() As Proxy.ProxySettings
            Get
                ' Proxy settings are kept on the command connection; this property holds nothing
                ' of its own.
                Return Me.m_ftpCommandConnection.ProxySettings
            End Get
            Set(Value As Proxy.ProxySettings)
                Me.m_ftpCommandConnection.ProxySettings = Value
            End Set
        End Property

        '''<Summary>
        '''Gets an object representing the directory on the FTP server.
        '''</Summary>
        Public ReadOnly Property RemoteDirectory() As RemoteDirectory
            Get
                Return Me.m_remoteDirectory
            End Get
        End Property

        '''<Summary>
        '''Gets an object representing a file on the FTP server.
        '''</Summary>
        Public ReadOnly Property RemoteFile() As RemoteFile
            Get
                Return Me.m_remoteFile
            End Get
        End Property

        '''<Summary>
        '''Gets or sets the System.ComponentModel.ISynchronizeInvoke object to use
        '''for event marshalling.
        '''</Summary>
        Public Property SynchronizingObject() As System.ComponentModel.ISynchronizeInvoke
            Get
                Return Me.m_synchronizingObject
            End Get
            Set(Value As System.ComponentModel.ISynchronizeInvoke)
                ' Copied into both connections at the moment of assignment, so their own events
                ' are marshalled the same way as this client's.
                Me.m_synchronizingObject = Value
                Me.m_ftpCommandConnection.SynchronizingObject = Value
                Me.m_ftpDataConnection.SynchronizingObject = Value
            End Set
        End Property

#End Region

    End Class
End Namespace

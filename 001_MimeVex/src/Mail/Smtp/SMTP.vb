Imports MimeVex.Mail.Message.Build

Namespace Mail.Smtp
    ''' <summary>
    ''' Sends messages through the first server of SMTPServers that accepts a connection.
    ''' </summary>
    Public Class SMTP
        ''' <summary>
        ''' Sends a message, or relays a prepared file, through the servers in SMTPServers, tried in
        ''' list order. For each server, run makes a new Transporter, connects, authorizes and runs
        ''' the job, and it stops at the first server that connects. Send and Relay both go through
        ''' run and differ only in the job they pass. transporter_ holds the Transporter in use so
        ''' that Cancel, called from another thread, can shut it down. cancelled_ turns a failure
        ''' raised after that point into a CancelException.
        ''' </summary>
        Private servers_ As New SMTPServerCollection
        Private options_ As New Options
        Private logFile_ As String = Nothing
        Private domain_ As String = Environment.MachineName
        Private transporter_ As Transporter = Nothing
        Private cancelled_ As Boolean = False

        Public Sub New()
        End Sub

        Public ReadOnly Property SMTPServers() As SMTPServerCollection
            Get
                Return servers_
            End Get
        End Property

        Public Property Options() As Options
            Get
                Return options_
            End Get
            Set(ByVal value As Options)
                options_ = value
            End Set
        End Property

        Public Property LogFile() As String
            Get
                Return logFile_
            End Get
            Set(ByVal value As String)
                logFile_ = value
            End Set
        End Property

        ''' <summary>
        ''' Name given with EHLO/HELO.
        ''' </summary>
        Public Property Domain() As String
            Get
                Return domain_
            End Get
            Set(ByVal value As String)
                domain_ = value
            End Set
        End Property

        Public Sub Send(ByVal msg As EmailMessage)
            Send(msg, Nothing)
        End Sub

        ''' <summary>
        ''' SSLInterface is an ISMTPTransport such as SSL.SMTP_SSL; a used one cannot connect again.
        ''' </summary>
        Public Sub Send(ByVal msg As EmailMessage, ByVal SSLInterface As Object)
            ' Passes msg.to_l(0), 0 and the current Options to the transporter's sendMessage.
            run(SSLInterface, Sub(t) t.sendMessage(msg.to_l(0), 0, options_))
        End Sub

        ''' <summary>
        ''' Sends a ready message file as it is; [to] is a comma-separated list.
        ''' </summary>
        Public Sub Relay(ByVal fileName As String, ByVal from As String, ByVal [to] As String)
            ' Runs the same server loop as Send, with the file, sender and recipient list handed
            ' to the transporter unchanged.
            run(Nothing, Sub(t) t.relay(fileName, from, [to]))
        End Sub

        ''' <summary>
        ''' Stops a running Send or Relay from another thread.
        ''' </summary>
        Public Sub Cancel()
            cancelled_ = True
            ' Copied to a local because run may clear transporter_ at the same moment. Shutdown
            ' errors are ignored because the operation is being abandoned anyway.
            Dim t As Transporter = transporter_
            If t IsNot Nothing Then
                Try
                    t.Shutdown()
                Catch
                End Try
            End If
        End Sub

        Private Sub run(ByVal SSLInterface As Object, ByVal job As Action(Of Transporter))
            ' With no server there is nothing to try and no lastError to throw at the end.
            If servers_.Count = 0 Then Throw New SMTPInnerException("No SMTP server given.")
            ' Reset so that a Cancel from an earlier run doesn't mark this one as cancelled.
            cancelled_ = False
            Dim lastError As Exception = Nothing
            For i As Integer = 0 To servers_.Count - 1
                Dim server As SMTPServer = servers_(i)
                Dim t As New Transporter
                ' CType throws InvalidCastException when SSLInterface isn't an ISMTPTransport.
                If SSLInterface IsNot Nothing Then t.Proto = CType(SSLInterface, ISMTPTransport)
                t.LogFile = logFile_
                ' Integer division by 1000: a Timeout of 30000 gives 30, and anything under 1000
                ' gives 0.
                t.Timeout = server.Timeout \ 1000
                transporter_ = t
                Try
                    Try
                        t.Connect(server.Name, server.Port, domain_, 0)
                    Catch e As Exception
                        ' Only a failed Connect moves on to the next server. Its error is kept for
                        ' the end, unless the failure came from Cancel.
                        If cancelled_ Then Throw New CancelException("Operation was cancelled.", e)
                        lastError = e
                        Continue For
                    End Try
                    ' Failures in Authorize or the job are not retried on another server. They
                    ' propagate as they are, or wrapped when the run was cancelled.
                    t.Authorize(server.AuthMode, server.Account, server.Password)
                    job(t)
                    Return
                Catch e As Exception When cancelled_ AndAlso Not TypeOf e Is CancelException
                    ' After Cancel, any exception is reported as a CancelException that carries
                    ' it. The filter leaves an existing CancelException unwrapped.
                    Throw New CancelException("Operation was cancelled.", e)
                Finally
                    ' Runs on success, on failure and on Continue For, so every Transporter made
                    ' is closed and transporter_ stops pointing at it. Close errors are swallowed
                    ' so that they can't replace the real outcome.
                    Try
                        t.close()
                    Catch
                    End Try
                    transporter_ = Nothing
                End Try
            Next
            ' Reached only when Connect failed on every server. The last server's error is thrown.
            Throw lastError
        End Sub
    End Class
End Namespace

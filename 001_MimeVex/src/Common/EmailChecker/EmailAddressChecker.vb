Imports System.ComponentModel
Imports System.Text

Namespace Common.EmailChecker
    ''' <summary>
    ''' Checks an address in three stages: syntax, then DNS mail servers, then asking each server
    ''' about the user. It stops after the stage chosen by EmailCheck. ErrorMessage is a single
    ''' instance field that each Check resets and the failing stage fills, so overlapping checks on
    ''' one instance overwrite each other's message.
    ''' </summary>
    Public Class EmailAddressChecker

        ''' <summary>
        ''' BeginCheck runs Check through this delegate's BeginInvoke on a pool thread, and EndCheck
        ''' recovers the delegate to finish the call.
        ''' </summary>
        Private Delegate Function CheckCallback(ByVal emailAddress As String) As EmailCheckResult

        Private Const DefaultFromEmailAddress As String = "support@mailcheck.example"
        ''' <summary>
        ''' Passed unchanged to the DNS lookup and to each MailServer.
        ''' </summary>
        Private Const DefaultTimeout As Integer = 60000

        Private _dnsServerAddresses As String()
        Private _emailCheck As EmailCheck
        Private _errorMessage As String
        Private _fromEmailAddress As String
        Private _synchronizingObject As ISynchronizeInvoke
        Private _timeout As Integer

        Public Event CheckCompleted As CheckCompletedEventHandler

        Public Sub New()
            Me._fromEmailAddress = DefaultFromEmailAddress
            Me._timeout = DefaultTimeout
            ' Any value other than Syntax or Domain runs all three stages.
            Me._emailCheck = EmailCheck.User

            EmailChecker.ShowNagDialog()
        End Sub

        Public Function BeginCheck(ByVal emailAddress As String) As IAsyncResult
            Return BeginCheck(emailAddress, Nothing)
        End Function


        Public Function BeginCheck(ByVal emailAddress As String, ByVal stateObject As Object) As IAsyncResult
            ' Routes completion through CheckAsyncCallback so that CheckCompleted is raised. The
            ' three-argument overload with a caller's own callback raises no event.
            Return BeginCheck(emailAddress, stateObject, AddressOf CheckAsyncCallback)
        End Function


        Public Function BeginCheck(ByVal emailAddress As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Dim checker As New CheckCallback(AddressOf Check)
            Return checker.BeginInvoke(emailAddress, asyncCallback, stateObject)
        End Function

        Public Function Check(ByVal emailAddress As String) As EmailCheckResult
            Try
                EmailChecker.Trace("Checking email address: " & emailAddress)

                ' Cleared first. The success paths never write it, so after a lone successful
                ' check it is Nothing.
                Me._errorMessage = Nothing

                ' Check that the email address has the correct syntax (user@domain.tld).
                ' If the check fails, we don't have to look in DNS - we know straight away that the email address is invalid.
                Dim parsedEmailAddress As Mailbox
                Try
                    ' Any exception from parsing counts as bad syntax, and no DNS or network work
                    ' follows.
                    parsedEmailAddress = New Mailbox(emailAddress)
                Catch ex As Exception
                    Me._errorMessage = ex.Message
                    EmailChecker.Trace("Bad syntax: " & ex.ToString())
                    Return EmailCheckResult.BadSyntax
                End Try

                ' Did we only want to check the syntax?
                If Me._emailCheck = EmailCheck.Syntax Then
                    Return EmailCheckResult.NoErrors
                End If

                ' Check that the domain exists, and has mail servers.
                ' If this check fails, we don't have to actually connect to the mail servers.
                ' We don't check the existance of the user here - we check this by connecting to the mail servers
                Dim mailServerNames As String() = Nothing
                Dim domain As String
                Try
                    ' Comments are stripped from the domain before the lookup. Any exception
                    ' during the lookup counts as BadDomain.
                    domain = Mailbox.StripComments(parsedEmailAddress.DomainName)

                    ' Explicit DNS servers are used only when the array is non-empty; Nothing or
                    ' an empty array uses the other overload.
                    If Me._dnsServerAddresses IsNot Nothing AndAlso Me._dnsServerAddresses.Length > 0 Then
                        mailServerNames = MailServer.GetMailServerNames(Me._dnsServerAddresses, domain, Me._timeout)
                    Else
                        mailServerNames = MailServer.GetMailServerNames(domain, Me._timeout)
                    End If
                Catch ex As Exception
                    Me._errorMessage = ex.Message
                    EmailChecker.Trace("Bad domain: " & ex.ToString())
                    Return EmailCheckResult.BadDomain
                End Try

                ' See if the domain has any mail servers.
                If mailServerNames.Length = 0 Then
                    Me._errorMessage = "There are no mail servers configured for the domain."
                    EmailChecker.Trace("Bad domain: " & Me._errorMessage)
                    Return EmailCheckResult.BadDomain
                End If

                ' Did we only want to check the domain?
                If Me._emailCheck = EmailCheck.Domain Then
                    Return EmailCheckResult.NoErrors
                End If

                ' Check that the user exists on one of these mail servers.
                If Not IsValidEmailAddress(mailServerNames, emailAddress) Then
                    Return EmailCheckResult.BadUser
                End If

                ' Everything seems OK
                EmailChecker.Trace("No errors")
                Return EmailCheckResult.NoErrors
            Catch ex As EmailCheckerException
                Throw
            Catch ex As Exception
                EmailChecker.Trace("Error checking email address " & emailAddress & ": " & ex.ToString)
                Throw New EmailCheckerException("Error checking email address " & emailAddress, ex)
            End Try
        End Function

        Private Sub CheckAsyncCallback(ByVal asyncResult As IAsyncResult)
            OnCheckCompleted(asyncResult)
        End Sub

        Public Function EndCheck(ByVal asyncResult As IAsyncResult) As EmailCheckResult
            ' The cast requires the IAsyncResult returned by BeginCheck. EndInvoke waits for
            ' Check, returns its result and rethrows any exception it threw.
            Dim checker As CheckCallback = DirectCast(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, CheckCallback)
            Return checker.EndInvoke(asyncResult)
        End Function

        ''' <summary>
        ''' Tries the servers in the order the lookup returned them and returns True at the first
        ''' that accepts the user, leaving _errorMessage untouched. Only when every server rejects
        ''' the user or throws does it store all collected messages and return False.
        ''' </summary>
        Private Function IsValidEmailAddress(ByVal mailServerNames As String(), ByVal emailAddress As String) As Boolean
            Dim address As String = Mailbox.StripComments(emailAddress)
            Dim sb As New StringBuilder

            ' Check that the user exists on one of these mail servers.
            For count As Integer = 0 To mailServerNames.Length - 1
                Try
                    Dim server As New MailServer(mailServerNames(count))

                    server.FromEmailAddress = Me._fromEmailAddress
                    server.Timeout = Me._timeout

                    If server.IsValidEmailAddress(address) Then
                        ' If the mail server says the user's OK, then we'll believe it.
                        Return True
                    Else
                        ' Otherwise, go round the loop again with the next mail server.
                        ' Add the error message to our list.
                        Dim builder As New StringBuilder
                        builder.Append("The mail server ")
                        builder.Append(mailServerNames(count))
                        builder.Append(" failed to validate the user name ")
                        builder.Append(address)
                        builder.Append(". " & System.Environment.NewLine)
                        builder.Append("The SMTP transcript is:" & System.Environment.NewLine)
                        ' The full SMTP transcript goes into the message, so ErrorMessage shows
                        ' each rejecting server's dialogue.
                        builder.Append(server.SmtpTranscript)

                        Dim message As String = builder.ToString()
                        EmailChecker.Trace("Bad user: " & message)
                        sb.Append(message)
                        sb.Append(System.Environment.NewLine)
                    End If
                Catch ex As Exception
                    ' Record the error and try the next mail server.
                    EmailChecker.Trace("Bad user: " & ex.ToString)
                    ' A failure for one server is recorded and the loop moves on rather than
                    ' ending the check.
                    sb.Append(ex.Message)
                    sb.Append(System.Environment.NewLine)
                End Try
            Next

            Me._errorMessage = sb.ToString()

            Return False
        End Function


        Private Sub OnCheckCompleted(ByVal asyncResult As IAsyncResult)
            ' CheckCompletedEvent is the event's hidden delegate field; Nothing means no handlers,
            ' so no arguments are created.
            If CheckCompletedEvent IsNot Nothing Then
                If Me._synchronizingObject IsNot Nothing Then
                    ' Queues the handlers on the synchronizing object's thread and returns at
                    ' once. Without such an object, handlers run on the worker thread that
                    ' finished Check.
                    Me._synchronizingObject.BeginInvoke(CheckCompletedEvent, New Object() {Me, New CheckCompletedEventArgs(asyncResult)})
                Else
                    RaiseEvent CheckCompleted(Me, New CheckCompletedEventArgs(asyncResult))
                End If
            End If
        End Sub

        Public Property DnsServerAddresses() As String()
            Get
                Return Me._dnsServerAddresses
            End Get
            Set(ByVal value As String())
                Me._dnsServerAddresses = value
            End Set
        End Property

        Public Property EmailCheck() As EmailCheck
            Get
                Return Me._emailCheck
            End Get
            Set(ByVal value As EmailCheck)
                Me._emailCheck = value
            End Set
        End Property

        Public ReadOnly Property ErrorMessage() As String
            Get
                Return Me._errorMessage
            End Get
        End Property


        Public Property FromEmailAddress() As String
            Get
                Return Me._fromEmailAddress
            End Get
            Set(ByVal value As String)
                Me._fromEmailAddress = value
            End Set
        End Property


        ''' <summary>
        ''' When set, CheckCompleted handlers run on this object's thread instead of the worker
        ''' thread.
        ''' </summary>
        Public Property SynchronizingObject() As ISynchronizeInvoke
            Get
                Return Me._synchronizingObject
            End Get
            Set(ByVal value As ISynchronizeInvoke)
                Me._synchronizingObject = value
            End Set
        End Property


        ''' <summary>
        ''' Used for both the DNS lookup and each mail server connection.
        ''' </summary>
        Public Property Timeout() As Integer
            Get
                Return Me._timeout
            End Get
            Set(ByVal value As Integer)
                Me._timeout = value
            End Set
        End Property

    End Class
End Namespace

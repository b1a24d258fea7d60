Option Strict On
Option Explicit On 

Imports System.Net.Sockets
Imports System.Text
Imports System.IO
Imports MimeVex.Mail.Encryption
Imports MimeVex.Mail.Encryption.Security
Imports MimeVex.Mail.Encryption.Security.AuthenticationMechanisms
Imports System.Security.Cryptography


Namespace Mail.Imap


    ''' <summary>
    ''' Provides access to IMAP4 commands as defined in RFC3501
    ''' </summary>
    Public Class IMAP

#Region " Declarations "

        Public Event DownloadStatus As IMAP4DownloadStatus
        Public Event logEvent_ As IMAP4ProtocolLog
        Public Event ServerMessage As IMAP4ServerMessage

        Private months() As String = {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
        ''' <summary>
        ''' Used for literal strings such as mailbox names, credentials and AUTH LOGIN data. Plain
        ''' commands are sent with Encoding.Default.
        ''' </summary>
        Private encoding_ As Encoding = System.Text.Encoding.Default

        Private recentCount_ As Integer = 0
        Private messagesCount_ As Integer = 0
        Private permanentFlags_ As String = ""
        Private uidValidity_ As Integer = 0
        Private unseen_ As Integer = 0

        Private x_ As Integer = 1
        Private y_ As Integer = 2

        Private isCancelled_ As Boolean = False
        Private response_ As String = ""
        ''' <summary>
        ''' True while a multi-step exchange (literal or authentication) is running. sendCommand and
        ''' appendMessage refuse to start another while it is set.
        ''' </summary>
        Private operating_ As Boolean = False
        Private envelopes_ As EnvelopeCollection = Nothing
        Private stream_ As Stream = Nothing
        Private cache_ As New CachedMessage
        ''' <summary>
        ''' The first command is tagged 100, and nextTag adds one per command.
        ''' </summary>
        Private tag_ As Integer = 100
        Private proto_ As IIMAPSSL = New BasicInterface()
        Private logfile_ As String = ""

        Friend mailboxes_ As MailboxCollection
        Friend s_ As BodyStructurePart
        Friend status_ As MailboxStatus

#End Region

        ''' <summary>
        ''' Constructs the IMAP object 
        ''' </summary>
        Public Sub New()
            TimeOut = 30
        End Sub

        ''' <summary>
        ''' Decodes one encoded word without its "=?" and "?=", in the form charset?Q-or-B?text, for
        ''' example "utf-8?B?SGk=" gives "Hi". Input with fewer than three parts is returned
        ''' unchanged.
        ''' </summary>
        Private Shared Function decodeRFC2047Word(ByVal param As String) As String
            Dim parts As String() = param.Split(New Char() {"?"c})
            If parts.Length >= 3 Then
                Dim bstream As MemoryStream = New MemoryStream()
                Dim enc As Encoding = Nothing
                Try
                    ' An unknown charset falls back to us-ascii instead of failing.
                    enc = System.Text.Encoding.GetEncoding(parts(0))
                Catch
                    enc = System.Text.Encoding.GetEncoding("us-ascii")
                End Try

                ' A decoding error leaves param as the undecoded word.
                Try
                    If parts(1).StartsWith("Q") OrElse parts(1).StartsWith("q") Then
                        parts(2) = parts(2).Replace("_", " ")
                        ' escape underscores
                        Dim sstream As MemoryStream = New MemoryStream(System.Text.Encoding.ASCII.GetBytes(parts(2)))
                        StreamUtils.qpCopy(bstream, sstream, sstream.Length)
                        param = enc.GetString(bstream.GetBuffer(), 0, CType(bstream.Length, Integer))
                        sstream.Close()
                    ElseIf parts(1).StartsWith("B") OrElse parts(1).StartsWith("b") Then
                        param = enc.GetString(System.Convert.FromBase64String(parts(2)))
                    End If
                Catch
                End Try
                bstream.Close()
            End If
            Return param
        End Function

        ''' <summary>
        ''' Recursive parser for one BODYSTRUCTURE part. It expects line to start just after the
        ''' part's opening '('. intval is the part counter of the enclosing level and flag is the
        ''' parent's part ID. parseFetchResponse starts with intval -1, so the outermost part gets
        ''' counter 0 and no partID.
        ''' </summary>
        Friend Function parseBodyStructurePart(ByRef line As String, ByRef flag As String, ByRef intval As Integer, ByVal r As StreamReader) As Object
            If line.Length <= 0 Then
                Return Nothing
            End If
            Dim current As New BodyStructurePart()
            intval += 1
            ' Part IDs follow IMAP section numbering. Children of the root are 1, 2, … . The
            ' children of part 2 are 2.1, 2.2, … .
            If intval > 0 Then
                If flag.Length > 0 Then
                    current.partID_ = flag & "." & intval.ToString()
                Else
                    current.partID_ = intval.ToString()
                End If
            End If
            Dim groupdepth As Integer = 0
            ' A leading '(' means a multipart body. The caller has already removed the multipart's
            ' own '(', so this one opens the first child, which is removed before recursing.
            If line.Chars(0) = "("c Then
                groupdepth = 1
                current.multiPartGroup_ = True
                line = line.Remove(0, 1)

                Dim newFlag As String = ""
                ' to build up flag values.
                Dim y As Integer = intval
                ' Each child level counts again from 1 under newFlag. Example: part 2 makes its
                ' children read flag "2" and counter 0, so they become 2.1 and 2.2.
                If y > 0 Then
                    intval = 0
                    If flag.Length > 0 Then
                        newFlag = flag & "." & y.ToString()
                    Else
                        newFlag = y.ToString()
                    End If
                End If
                While line.Length > 0
                    Dim t As Integer = intval
                    Dim b As BodyStructurePart = CType(parseBodyStructurePart(line, newFlag, t, r), BodyStructurePart)
                    intval = t
                    If b IsNot Nothing Then
                        current.Nodes.Add(b)
                        ' A child that ended on a literal may have used up the line. The next line
                        ' then holds the rest of the response.
                        If line.Length <= 0 Then
                            line = r.ReadLine()
                        End If
                        ' This drops the child's closing ')'. Children follow each other directly,
                        ' as "(...)(...)", so a further '(' means another child and anything else
                        ' ends the list.
                        line = line.Remove(0, 1)
                        If line.Chars(0) = "("c Then
                            line = line.Remove(0, 1)
                        Else
                            Exit While
                        End If
                    Else
                        Exit While
                    End If
                End While

                ' Restores this part's own counter, so the caller's next sibling gets the next
                ' number at this level.
                intval = y
                If current IsNot Nothing Then
                    current.contentType_ = "multipart"
                    current.contentSubType_ = parseList(line, r)
                    ' This reads the multipart's parameter list, for example ("type" "text/html"
                    ' "boundary" "xyz"), and keeps the value of the pair named boundary.
                    Dim p As String = parseList(line, r)
                    Dim name As String = parseList(p, r)
                    Do While name.Length > 0
                        Dim value As String = parseList(p, r)
                        If String.Compare(name, "boundary", True) = 0 Then current.boundary_ = value
                        name = parseList(p, r)
                    Loop
                    ' Disposition and language are optional extensions. They are read only while
                    ' the multipart's closing ')' has not been reached.
                    If line.Chars(0) <> ")"c Then
                        p = parseList(line, r)
                        If p.Length > 0 Then
                            current.contentDisposition_ = parseList(p, r)
                        End If
                    End If
                    If line.Chars(0) <> ")"c Then
                        current.contentLanguage_ = parseList(line, r)
                    End If
                    ' The body location follows the language.
                    If line.Length > 0 AndAlso line.Chars(0) <> ")"c Then parseList(line, r)
                End If

                Return current
            End If
            Dim contentType As Integer = 0
            ' Single-part layout: type, subtype, parameters, id, description, encoding and size.
            ' Text parts add a line count. message/rfc822 adds an envelope, a nested body
            ' structure and a line count. Then come md5, disposition and language.
            If groupdepth = 0 Then
                current.contentType_ = parseList(line, r)
                current.contentSubType_ = parseList(line, r)
                If current.ContentType.ToLower().StartsWith("text") Then
                    contentType = x_
                ElseIf current.ContentType.ToLower().StartsWith("message") AndAlso current.ContentSubType.CompareTo("rfc822") = 0 Then
                    contentType = y_
                End If
                ' paramOrNil holds the inner text of the parameter list, or "" for NIL, which
                ' skips the loop.
                Dim paramOrNil As String = parseList(line, r)
                While paramOrNil.Length > 0
                    Dim p As New ValuePair()
                    p.name_ = parseList(paramOrNil, r)
                    p.value_ = parseList(paramOrNil, r)

                    ' Prefix match ignoring case on the first 4 characters, so "NAME" and "name*"
                    ' both match. The value may hold RFC 2047 encoded words.
                    If String.Compare(p.name_, 0, "name", 0, 4, True) = 0 Then
                        p.value_ = decodeParameter(p.value_)
                    End If

                    ' The loop stops when the next token in the list is empty, which means the
                    ' list is used up. The token is read from a copy, so the next pair keeps it.
                    Dim rest As String = paramOrNil
                    Dim close As String = parseList(rest, Nothing)
                    current.ContentTypeValuePairs.Add(p)
                    If close.Length < 1 Then
                        ' If a literal inside the list pulled in the next line, that continuation
                        ' sits in paramOrNil after the list's ')', while line is empty. Dropping
                        ' ") " lets parsing resume there.
                        If line.Length <= 0 AndAlso paramOrNil.Length > 0 AndAlso paramOrNil.Chars(0) = ")"c Then
                            line = paramOrNil.Remove(0, 2)
                        End If
                        Exit While
                    End If
                End While
                current.contentID_ = parseList(line, r)
                current.contentDescription_ = parseList(line, r)
                current.contentTransEncoding_ = parseList(line, r)
                Dim bodySize As String = parseList(line, r)
                If bodySize.Length > 0 Then
                    Try
                        ' A non-numeric or oversized size is ignored and bodySize keeps its
                        ' default.
                        current.bodySize_ = Convert.ToInt32(bodySize, 10)
                    Catch
                    End Try
                End If

                If contentType = x_ Then
                    Dim bodyLines As String = parseList(line, r)
                    If bodyLines.Length > 0 Then
                        Try
                            current.bodyLines_ = Convert.ToInt32(bodyLines, 10)
                        Catch
                        End Try
                    End If
                ElseIf contentType = y_ Then
                    ' Drops the '(' of the embedded envelope. The envelope is parsed only to move
                    ' past it.
                    line = line.Remove(0, 1)
                    Dim E As New Envelope()
                    parseEnvelope(line, r, E)
                    ' This skips to the line count after the nested body structure. If the token
                    ' read is still a list, one more item is read to reach the count.
                    Dim res As String = parseList(line, r)
                    res = parseList(line, r)
                    Dim bl As String = ""
                    If res.Length > 0 AndAlso res.Chars(0) = "("c Then
                        bl = parseList(line, r)
                    Else
                        bl = res
                    End If
                    If bl.Length > 0 Then
                        Try
                            current.bodyLines_ = Convert.ToInt32(bl, 10)
                        Catch
                        End Try
                    End If

                End If
                current.md5_ = parseList(line, r)
                ' The disposition is a list such as ("attachment" ("filename" "a.txt")). Its first
                ' item is the disposition type and the second is its parameter list.
                Dim disposition_list As String = parseList(line, r)
                If disposition_list.Length > 0 Then
                    current.contentDisposition_ = parseList(disposition_list, r)
                    Dim qParamOrNil As String = parseList(disposition_list, r)
                    While qParamOrNil.Length > 0
                        Dim qq As New ValuePair()
                        qq.name_ = parseList(qParamOrNil, r)
                        qq.value_ = parseList(qParamOrNil, r)

                        ' Prefix match ignoring case, so "filename*" is decoded too.
                        If String.Compare(qq.name_, 0, "filename", 0, 8, True) = 0 Then
                            qq.value_ = decodeParameter(qq.value_)
                        End If

                        Dim rest As String = qParamOrNil
                        Dim close As String = parseList(rest, Nothing)
                        current.ContentDispValuePairs.Add(qq)
                        ' A following token, read from a copy so that the next pair keeps it, means
                        ' more pairs remain, so parsing continues while text is left.
                        If close.Length > 0 Then
                            If qParamOrNil.Length > 0 Then
                                Continue While
                            Else
                                Exit While
                            End If
                        End If
                        ' The same case as for the content-type parameters: after a literal, the
                        ' continuation of the response sits in the parameter text past ") ".
                        If line.Length <= 0 AndAlso qParamOrNil.Length > 0 AndAlso qParamOrNil.Chars(0) = ")"c Then
                            line = qParamOrNil.Remove(0, 2)
                        End If
                        Exit While
                    End While
                End If
                current.contentLanguage_ = parseList(line, r)
                ' The body location follows the language.
                If line.Length > 0 AndAlso line.Chars(0) <> ")"c Then parseList(line, r)
            End If
            Return current
        End Function

        ''' <summary>
        ''' Sends APPEND. The mailbox name goes as a literal when it needs quoting. dateTimeText, when not
        ''' empty, is sent quoted after the flags. The message always goes as a literal whose size
        ''' comes from input.Length, so input must support Length, and a non-seekable stream throws.
        ''' operating_ blocks other commands until the reply is read.
        ''' </summary>
        Private Sub appendMessage(ByVal mailboxName As String, ByVal flags As String, ByVal dateTimeText As String, ByVal input As Stream)
            mailboxName = MailboxEncoder.Encode(mailboxName)
            If operating_ Then
                Throw New OperationInProgressException("Operation in progress.")
            End If
            If Not proto_.IsConnected() Then
                If isCancelled_ Then
                    Throw New IMAP4CancelException("The operation was cancelled")
                Else
                    Throw New IMAP4ConnectionException("An IMAP4 connection is not established.")
                End If
            End If
            operating_ = True
            Try
                Dim tag As Integer = nextTag()
                Dim command As String = tag.ToString() & " APPEND "
                Dim literalAccepted As Boolean = True
                ' The literal route waits for "+" before sending the name. command is then
                ' cleared, so the flags and the size are not preceded by a second tag.
                If isQuoted(mailboxName) Then
                    command += "{" & mailboxName.Length.ToString() & "}"
                    If sendIncomplete(command, tag) Then
                        Log(command)
                        proto_.send(mailboxName & " ", True, encoding_)
                        command = ""
                    Else
                        ' If the name literal is refused, the message is never sent, and the
                        ' refusal in response_ is checked below.
                        literalAccepted = False
                    End If
                Else
                    command += mailboxName
                End If
                If literalAccepted Then
                    If flags.Length > 0 Then
                        If command.Length > 0 Then
                            command += " "
                        End If
                        command += flags
                    End If
                    If dateTimeText.Length > 0 Then
                        If command.Length > 0 Then
                            command += " "
                        End If

                        command += ControlChars.Quote + dateTimeText + ControlChars.Quote
                    End If
                    If command.Length > 0 Then
                        command += " "
                    End If
                    ' The literal count must equal the number of bytes copied below. Example: a
                    ' 5120-byte stream gives {5120}, sent in chunks of 2000, 2000 and 1120 bytes.
                    command = command & "{" & input.Length.ToString() & "}"
                    If sendIncomplete(command, tag) Then
                        Const bufferSize As Integer = 2000
                        Dim buffer() As Byte = New Byte(bufferSize - 1) {}
                        Dim num As Integer = input.Read(buffer, 0, bufferSize)
                        Do While num > 0
                            proto_.send(buffer, num)
                            num = input.Read(buffer, 0, bufferSize)
                        Loop ' while
                        ' The final CRLF ends the APPEND command after the literal.
                        proto_.send(ControlChars.CrLf, False)
                        response_ = readTaggedResponse(tag)

                    End If
                End If

                If response_ Is Nothing Then
                    Throw New IMAP4ProtocolException("Response not received.")
                Else
                    ' Strips the tag and spaces, so "104 NO …" becomes "NO …" before the status
                    ' checks.
                    Do While response_.Length > 0
                        If response_.Chars(0) <> " "c AndAlso Not Char.IsDigit(response_.Chars(0)) Then
                            Exit Do
                        End If
                        response_ = response_.Remove(0, 1)
                    Loop ' while

                    ' An [ALERT] response code is passed on to the application through
                    ' ServerMessage before the NO or BAD exception.
                    Dim alert As Integer = response_.IndexOf("ALERT")
                    If alert <> -1 Then
                        ' The text after the "]" that closes the ALERT code.
                        Dim endbrack As Integer = response_.IndexOf("]", alert)
                        Dim message As String = response_.Substring(alert + 5).Trim()
                        If endbrack <> -1 Then
                            message = response_.Substring(endbrack + 1).Trim()
                        End If
                        RaiseEvent ServerMessage(EventType.Alert, 0, message, Nothing)
                    End If

                    If response_.StartsWith("NO") Then
                        Throw New IMAP4NoException(response_)
                    End If
                    If response_.StartsWith("BAD") Then
                        Throw New IMAP4BadException(response_)
                    End If
                End If
            Finally
                operating_ = False
            End Try
        End Sub

        ''' <summary>
        ''' Appends a message to the specified mailbox.
        ''' </summary>
        ''' <param name="Mailbox">The name of the mailbox to add this message to</param>
        ''' <param name="Flags">The flags to set for this message</param>
        ''' <param name="InputStream">A stream of data to add a message from.
        ''' </param>
        Public Sub Append(ByVal Mailbox As String, ByVal Flags As FlagValues, ByVal InputStream As Stream)
            appendMessage(Mailbox, FlagData.ToString(Flags), "", InputStream)
        End Sub

        ''' <summary>
        ''' AUTHENTICATE LOGIN sends the account and then the password, each base64-encoded with
        ''' encoding_, after a "+" prompt from the server.
        ''' </summary>
        Private Sub authLogin(ByVal Account As String, ByVal Password As String)
            operating_ = True
            Try
                Dim tag As Integer = nextTag()
                Dim command As String = tag.ToString() & " AUTHENTICATE LOGIN" + ControlChars.CrLf
                Log(command)
                proto_.send(command, False)

                Dim r As StreamReader = proto_.getReader()
                response_ = r.ReadLine()
                Log(response_)
                If response_.StartsWith("+") Then
                    ' request for userid
                    command = Convert.ToBase64String(encoding_.GetBytes(Account)) + ControlChars.CrLf
                    Log(command)
                    proto_.send(command, False)
                    response_ = r.ReadLine()
                    Log(response_)
                    If response_.StartsWith("+") Then
                        ' request for password
                        command = Convert.ToBase64String(encoding_.GetBytes(Password)) & ControlChars.CrLf
                        ' The password itself is never written to the log.
                        Log("Sending encoded password" & ControlChars.CrLf)
                        proto_.send(command, False)
                        readResponse(tag)
                        Return
                    Else
                        ' A tagged line instead of a prompt is a refusal. The tag is removed so
                        ' the status word decides between NO and BAD.
                        If response_.StartsWith(tag.ToString()) Then
                            response_ = response_.Replace(tag.ToString(), " ")
                            response_ = response_.TrimStart(New Char(-1) {})
                        End If

                        If response_.StartsWith("NO") Then
                            Throw New IMAP4NoException(response_)
                        End If
                        Throw New IMAP4BadException(response_)
                    End If
                Else
                    If response_.StartsWith(tag.ToString()) Then
                        response_ = response_.Replace(tag.ToString(), " ")
                        response_ = response_.TrimStart(New Char(-1) {})
                    End If

                    If response_.StartsWith("NO") Then
                        Throw New IMAP4NoException(response_)
                    End If
                    Throw New IMAP4BadException(response_)
                End If
            Finally
                operating_ = False
            End Try
        End Sub

        ''' <summary>
        ''' Decodes RFC 2047 encoded words within plain text. Example: "Re: =?utf-8?B?SGk=?=" gives
        ''' "Re: Hi". Text outside encoded words is copied unchanged.
        ''' </summary>
        Friend Shared Function decodeParameter(ByVal s As String) As String
            Dim dest As New StringBuilder(s.Length)
            Dim src As String = s
            Dim start As Integer = src.IndexOf("=?")
            Do While start <> -1
                If start > 0 Then
                    dest.Append(src, 0, start)
                End If
                src = src.Substring(start + 2)
                ' An encoded word needs charset?encoding?text?=, so two more '?' marks and a
                ' closing "?=" are searched for after "=?".
                Dim bar As Integer = If(src.Length > 0, src.IndexOf("?", 1), -1)
                If bar <> -1 Then
                    bar = src.IndexOf("?", bar + 1)
                    If bar <> -1 Then
                        bar = src.IndexOf("?=", bar + 1)
                        If bar <> -1 Then
                            Dim word As String = src.Substring(0, bar)
                            Dim decoded As String = decodeRFC2047Word(word)
                            dest.Append(decoded, 0, decoded.Length)
                            ' Whitespace between two encoded words is dropped, so they join
                            ' without a gap.
                            src = src.Substring(bar + 2)
                            If src.TrimStart().StartsWith("=?") Then src = src.TrimStart()
                            start = src.IndexOf("=?")
                            Continue Do
                        Else
                            ' If the markers are incomplete, "=?" is put back as plain text and
                            ' the search moves on to a later "=?". Whatever remains at the end is
                            ' appended as it stands.
                            src = "=?" & src
                            start = src.IndexOf("=?", 2)
                            Continue Do
                        End If
                    Else
                        src = "=?" & src
                        start = src.IndexOf("=?", 2)
                        Continue Do
                    End If
                Else
                    src = "=?" & src
                    start = src.IndexOf("=?", 2)
                    Continue Do
                End If
            Loop

            dest.Append(src)
            Return dest.ToString()
        End Function

        ''' <summary>
        ''' Stops the connection from another thread and leaves a fresh transport. Later commands
        ''' fail with IMAP4CancelException until Connect is called again.
        ''' </summary>
        Public Sub Cancel()
            Try
                ' The timeout lives in the transport, so it is read before the transport is
                ' replaced and copied onto the new one.
                Dim savedTimeOut As Integer = Me.TimeOut
                Try
                    If proto_.IsConnected() Then
                        proto_.Shutdown(SocketShutdown.[Both])
                    End If
                    proto_.Close()
                Catch
                End Try
                proto_ = New BasicInterface()
                Me.TimeOut = savedTimeOut
            Catch
            End Try
            ' Set last, so Connect and command errors can tell a cancel from a dropped connection.
            isCancelled_ = True
        End Sub

        ''' <summary>
        ''' Connects to an IMAP4 server using port 143.
        ''' </summary>
        ''' <param name="Server">The name or IP address of the IMAP4 server.</param>
        '''<overloads>
        '''Connects to an IMAP4 server
        '''</overloads>
        Public Sub Connect(ByVal Server As String)
            Connect(Server, 143)
        End Sub

        ''' <summary>
        ''' Connects to an IMAP4 server on the specified port as an insecure connection.
        ''' </summary>
        ''' <param name="Server">The name or IP address of the IMAP4 server.</param>
        ''' <param name="Port">The port to connect to.</param>
        Public Sub Connect(ByVal Server As String, ByVal Port As Integer)
            ' A new connection clears the flag set by Cancel.
            isCancelled_ = False
            Try
                proto_.connect(Server, Port)
                ' The greeting is read and checked here only when the transport has not already
                ' started TLS.
                If Not proto_.StartedTLS() Then
                    proto_.recv(response_, 4012)
                End If
            Catch ex As IMAP4InnerException
                If isCancelled_ Then
                    Throw New IMAP4CancelException("Operation was cancelled.")
                Else
                    Throw New IMAP4ConnectionException(ex.Message, ex.InnerException)
                End If
            End Try
            If Not proto_.StartedTLS() Then
                Log(response_)
                ' The greeting must be untagged and start with "*". Otherwise
                ' IMAP4ProtocolException carries the server's text.
                If Not response_.StartsWith("*") Then
                    Throw New IMAP4ProtocolException(response_)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Connects to an IMAP4 server on the specified port using a user defined TLS/SSL library
        ''' </summary>
        ''' <param name="Server">The name or IP address of the server</param>
        ''' <param name="Port">The port number to use for the connection</param>
        ''' <param name="SSLInterface">An implementation of the mail.imap.IIMAPSSL interface</param>
        Public Sub Connect(ByVal Server As String, ByVal Port As Integer, ByVal SSLInterface As Object)
            ' The timeout is kept in proto_, so a value set before this replacement does not carry
            ' over to the new interface. CType throws if the object does not implement IIMAPSSL.
            proto_ = CType(SSLInterface, IIMAPSSL)
            proto_.ActiveProtocol(SSLProtocol.Tls)
            Connect(Server, Port)
        End Sub


        ''' <summary>
        ''' Copies the current Message to the specified mailbox
        ''' </summary>
        ''' <param name="MessageSet">The message set to delete. Multiple ID's can be specified
        ''' by using a comma delimiter or the ':' character to specify a range of Message ID's
        ''' </param>
        ''' <param name="Type">The type of Message ID to use. This can be either an Ordinal
        ''' Position Number or a Unique Identifier</param>
        ''' <param name="DestinationMailbox">The target mailbox that the Message will be copied to</param>
        Public Sub CopyMessages(ByVal MessageSet As String, ByVal Type As MessageID, ByVal DestinationMailbox As String)
            ' get the destination mailbox
            DestinationMailbox = MailboxEncoder.Encode(DestinationMailbox)
            Dim command As String = ""

            If Type = MessageID.UID Then
                command = "UID "
            End If

            If isQuoted(DestinationMailbox) Then
                ' The literal goes in the same write as the command, without waiting for a "+"
                ' continuation.
                command = command & "COPY " & MessageSet.Trim() & " {" & DestinationMailbox.Length.ToString() & "}" & ControlChars.CrLf & DestinationMailbox
            Else
                command = command & "COPY " & MessageSet.Trim() & " " & DestinationMailbox
            End If
            sendAsciiCommand(command)
        End Sub

        ''' <summary>
        ''' CRAM-MD5 login. The server's base64 challenge is answered with the account name and a
        ''' hex HMAC-MD5 of the challenge keyed with the password.
        ''' </summary>
        Private Sub cramLogin(ByVal Account As String, ByVal Password As String)
            operating_ = True
            Try
                Dim tag As Integer = nextTag()
                Dim command As String = tag.ToString() + " AUTHENTICATE CRAM-MD5" + ControlChars.CrLf
                Log(command)
                proto_.send(command, True)

                Dim r As StreamReader = proto_.getReader()
                response_ = r.ReadLine()
                Log(response_)
                If response_.StartsWith("+") Then
                    ' Substring(2) drops the "+ " before the base64 challenge.
                    Dim text As Byte() = Convert.FromBase64String(response_.Substring(2))
                    Dim sequence As String = System.Text.Encoding.ASCII.GetString(text)
                    ' Only the part from '<' to '>' is hashed. A challenge without both brackets
                    ' ends in IMAP4ProtocolException.
                    Dim startptr As Integer = sequence.IndexOf("<")
                    If startptr <> -1 Then
                        Dim endptr As Integer = sequence.IndexOf(">")
                        If endptr <> -1 Then
                            sequence = sequence.Substring(startptr, endptr - startptr + 1)

                            Dim digest As Byte() = (New MimeVex.Mail.Encryption.Security.Cryptography.HMAC(New MD5CryptoServiceProvider(), System.Text.Encoding.Default.GetBytes(Password))).ComputeHash(System.Text.Encoding.ASCII.GetBytes(sequence))
                            Dim sb As New StringBuilder()
                            sb.Append(Account + " ")
                            Dim j As Integer = 0
                            Do While j < digest.Length
                                ' Each digest byte becomes two lowercase hex digits, for example
                                ' 10 becomes "0a". 16 bytes give 32 characters.
                                sb.Append([String].Format("{0:x2}", digest(j)))
                                j += 1
                            Loop ' while
                            ' The reply is base64 of "account hexdigest". Only a placeholder line
                            ' is logged.
                            command = Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(sb.ToString())) + ControlChars.CrLf
                            Log("Sending encoded password." & ControlChars.CrLf)
                            proto_.send(command, False)
                            readResponse(tag)
                            Return
                        End If
                    End If

                    Throw New IMAP4ProtocolException("Error decoding CRAM-MD5 response.")
                Else
                    If response_.StartsWith(tag.ToString()) Then
                        response_ = response_.Replace(tag.ToString(), " ")
                        response_ = response_.TrimStart(New Char(-1) {})
                    End If

                    If response_.StartsWith("NO") Then
                        Throw New IMAP4NoException(response_)
                    End If
                    Throw New IMAP4BadException(response_)
                End If
            Finally
                operating_ = False
            End Try
        End Sub

        ''' <summary>
        ''' Creates a new mailbox on the server
        ''' </summary>
        ''' <param name="box">The name of the mailbox to create</param>
        Public Sub CreateMailbox(ByVal box As String)
            box = MailboxEncoder.Encode(box)
            ' Names that need quoting go as a literal after the server's "+". A refusal is turned
            ' into a NO or BAD exception.
            If isQuoted(box) Then
                If operating_ Then
                    Throw New OperationInProgressException("Operation in progress.")
                End If

                Try
                    operating_ = True
                    Dim tag As Integer = nextTag()
                    If sendIncomplete(tag.ToString() + " CREATE {" + box.Length.ToString() + "}", tag) Then
                        proto_.send(box, True, encoding_)
                        proto_.send(ControlChars.CrLf, False)
                        readResponse(tag)
                    Else
                        ' error condition
                        If response_.StartsWith("NO") Then
                            Throw New IMAP4NoException(response_)
                        ElseIf response_.StartsWith("BAD") Then
                            Throw New IMAP4BadException(response_)
                        End If
                    End If
                Finally
                    operating_ = False
                End Try

            Else
                sendAsciiCommand("CREATE " + box)
            End If
        End Sub

        ''' <summary>
        ''' Deletes selected mailboxes
        ''' </summary>
        ''' <param name="box">The name of the mailbox to delete</param>
        Public Sub DeleteMailbox(ByVal box As String)
            box = MailboxEncoder.Encode(box)
            Dim command As String = Nothing
            If isQuoted(box) Then
                command = "DELETE {" + box.Length.ToString() + "}" + ControlChars.CrLf + box
            Else
                command = "DELETE " + box
            End If
            sendAsciiCommand(command)
        End Sub

        ''' <summary>
        ''' Marks one or more messages as deleted. This does not physically delete the message. 
        ''' You phhysically delete the message with the Expunge() method.
        ''' </summary>
        ''' <param name="MessageSet">The message set to delete. Multiple ID's can be specified
        ''' by using a comma delimiter or the ':' character to specify a range of Message ID's
        ''' </param>
        ''' <param name="Type">The type of Message ID to use. This can be either an Ordinal
        ''' Position Number or a Unique Identifier</param>
        ''' <seealso cref="Expunge"/>
        Public Sub DeleteMessages(ByVal MessageSet As String, ByVal Type As MessageID)
            SetMessageFlags(MessageSet, Type, "(\Deleted)", FlagAction.Add, FlagOption.None)
        End Sub


        ''' <summary>
        ''' Copies exactly size characters from the reader to output. The characters come through
        ''' the same StreamReader used for response lines, so no buffered data is skipped.
        ''' </summary>
        Private Sub download(ByVal r As StreamReader, ByVal size As Integer, ByVal output As Stream, ByVal status As IMAP4DownloadStatus)
            Dim bufferSize As Integer = 4096
            Dim buffer() As Char = New Char(bufferSize - 1) {}
            ' KOI8-R is a single-byte encoding, so each character read becomes one byte and
            ' bytesRead equals read.
            Dim encoder As Encoding = System.Text.Encoding.GetEncoding("KOI8-R")
            Dim total As Integer = 0
            Dim leftOver As Integer = size
            Do
                ' The last read is limited to what remains, so no text after the literal is taken.
                If bufferSize > leftOver Then
                    bufferSize = leftOver
                End If
                Dim read As Integer = r.Read(buffer, 0, bufferSize)
                If read = 0 AndAlso leftOver > 0 Then
                    Throw New IMAP4ConnectionException("The connection closed before the whole literal arrived.")
                End If
                Dim b As Byte() = encoder.GetBytes(buffer, 0, read)

                Dim bytesRead As Integer = b.Length
                output.Write(b, 0, bytesRead)
                total += bytesRead
                leftOver -= bytesRead
                If status IsNot Nothing Then
                    ' Progress is reported after every chunk as (size, total). For size 10000 the
                    ' totals are 4096, 8192 and 10000.
                    status.Invoke(size, total)
                End If
            Loop While leftOver > 0
        End Sub

        ''' <summary>
        ''' Downloads just the message header for the selected message 
        ''' </summary>
        ''' <param name="MessageNumber">The Ordinal Position or Unique Identifier of the Message</param>
        ''' <param name="Type">The type of Message ID to use. This can be either an Ordinal
        ''' Position Number or a Unique Identifier</param>
        ''' <param name="OutStream">The stream to download the header to</param>
        Public Sub DownloadHeader(ByVal MessageNumber As String, ByVal Type As MessageID, ByVal OutStream As Stream)
            sendFetchCommand(MessageNumber, "RFC822.HEADER", OutStream, Type)
        End Sub

        ''' <summary>
        ''' Downloads the entire message
        ''' </summary>
        ''' <param name="MessageNumber">The Ordinal Position or Unique Identifier of the Message
        ''' to download</param>
        ''' <param name="Type">The type of Message ID to use. This can be either an Ordinal
        ''' Position Number or a Unique Identifier</param>
        ''' <param name="OutStream">The stream to download the Message to</param>
        Public Sub DownloadMessage(ByVal MessageNumber As String, ByVal Type As MessageID, ByVal OutStream As Stream)
            sendFetchCommand(MessageNumber, "RFC822", OutStream, Type)
        End Sub

        ''' <summary>
        ''' With a part ID, the part's MIME headers are fetched first and then its body, so
        ''' OutStream receives both in that order. BODY.PEEK does not set \Seen. An empty or Nothing
        ''' ID fetches BODY.PEEK[], the whole message.
        ''' </summary>
        Public Sub DownloadMessagePart(ByVal MessageNumber As String, ByVal Type As MessageID, ByVal MessagePartID As String, ByVal OutStream As Stream)
            If MessagePartID IsNot Nothing AndAlso MessagePartID <> "" Then
                sendFetchCommand(MessageNumber, "BODY.PEEK[" + MessagePartID + ".MIME]", OutStream, Type)
            End If
            sendFetchCommand(MessageNumber, "BODY.PEEK[" + MessagePartID + "]", OutStream, Type)
        End Sub


        ''' <summary>
        ''' Opens the specified mailbox. This method locks the mailbox so no changes can be made
        ''' to it
        ''' </summary>
        ''' <param name="box">The name of the mailbox to open</param>
        Public Sub ExamineMailbox(ByVal box As String)
            Dim command As String = Nothing
            box = MailboxEncoder.Encode(box)
            ' Names with a backslash, a quote, a space or parentheses go as a literal. The literal
            ' is sent in the same write as the command, without waiting for a "+" continuation.
            If box.IndexOf("\"c) <> -1 OrElse box.IndexOf(ControlChars.Quote) <> -1 OrElse box.IndexOf(" "c) <> -1 OrElse box.IndexOf(")"c) <> -1 OrElse box.IndexOf("("c) <> -1 Then
                command = "EXAMINE {" + box.Length.ToString() + "}" + ControlChars.CrLf + box
            Else
                command = "EXAMINE " + box
            End If
            sendAsciiCommand(command)
        End Sub

        ''' <summary>
        ''' Expunges Messages from the server
        ''' </summary>
        Public Sub Expunge()
            sendAsciiCommand("EXPUNGE")
        End Sub

        ''' <summary>
        ''' Gets the BodyStructure of a specified Message
        ''' </summary>
        ''' <param name="MessageNumber">The Ordinal Position or Unique Identifier of the Message
        ''' to download</param>
        ''' <param name="Type">The type of Message ID to use. This can be either an Ordinal
        ''' Position Number or a Unique Identifier</param>
        ''' <returns>A BodyStructurePart object that contains Message Content Information</returns>
        Public Function GetBodyStructure(ByVal MessageNumber As String, ByVal Type As MessageID) As BodyStructurePart
            ' s_ receives the parsed structure during the fetch. If the server sends none, this
            ' empty part is returned.
            s_ = New BodyStructurePart()
            ' empty body structure on entry
            sendFetchCommand(MessageNumber, "BODYSTRUCTURE", Nothing, Type)
            Dim B As BodyStructurePart = s_
            s_ = Nothing
            Return B
        End Function

        ''' <summary>
        ''' Gets the Message Envelopes for all messages in the selected mailbox
        ''' </summary>
        ''' <returns>An EvelopCollection object containing Envelope information for each Message</returns>
        Public Function GetEnvelopes() As EnvelopeCollection
            Dim E As EnvelopeCollection = New EnvelopeCollection()
            ' envelopes_ being set is the signal for parseFetchResponse to collect envelopes. It
            ' is cleared afterwards, so other fetches add nothing.
            envelopes_ = E
            ' tell it to store all envelopes in E
            sendFetchCommand("1:*", "(ENVELOPE UID FLAGS RFC822.SIZE INTERNALDATE BODY.PEEK[HEADER.FIELDS (x-priority)])" _
                , Nothing, MessageID.OrdinalPosition)
            envelopes_ = Nothing
            Return E
        End Function

        ''' <summary>
        ''' Gets the Message Envelope for the specified messages in the selected mailbox
        ''' </summary>
        ''' <param name="MessageSet">The message set to delete. Multiple ID's can be specified
        ''' by using a comma delimiter or the ':' character to specify a range of Message ID's
        ''' </param>
        ''' <param name="Type">The type of Message ID to use. This can be either an Ordinal
        ''' Position Number or a Unique Identifier</param>
        ''' <returns>An EvelopCollection object containing Envelope information for each Message</returns>
        Public Function GetEnvelopes(ByVal MessageSet As String, ByVal Type As MessageID) As EnvelopeCollection
            Dim E As EnvelopeCollection = New EnvelopeCollection()
            envelopes_ = E
            ' tell it to store all envelopes in E
            sendFetchCommand(MessageSet, "(ENVELOPE UID FLAGS RFC822.SIZE INTERNALDATE BODY.PEEK[HEADER.FIELDS (x-priority)])" _
                , Nothing, Type)
            envelopes_ = Nothing
            Return E
        End Function

        Public Function GetEnvelopes(ByVal MessageSet As String, ByVal Type As MessageID, ByVal HeaderFields As String) As EnvelopeCollection
            Dim E As EnvelopeCollection = New EnvelopeCollection()
            envelopes_ = E
            ' HeaderFields are extra space-separated header names placed in the list after
            ' x-priority, for example "References List-Id".
            sendFetchCommand(MessageSet, "(ENVELOPE UID FLAGS RFC822.SIZE INTERNALDATE BODY.PEEK[HEADER.FIELDS " + "(x-priority " + HeaderFields + ")])" _
                , Nothing, Type)
            envelopes_ = Nothing
            Return E
        End Function



        ''' <summary>
        ''' Gets all available mailboxes on the server
        ''' </summary>
        ''' <returns>A MailboxCollection of all mailboxes available to this user</returns>
        Public Function GetMailboxes() As MailboxCollection
            Return GetMailboxes(MailboxType.All)
        End Function

        ''' <summary>
        ''' Gets the available mailboxes.
        ''' </summary>
        ''' <param name="Type">Specifies the type of mailboxes to retrieve from the server.</param>
        ''' <returns>A MailboxCollection containing the mailboxes available.</returns>
        Public Function GetMailboxes(ByVal Type As MailboxType) As MailboxCollection
            Return GetMailboxes(Type, "", "*")
        End Function

        Public Function GetMailboxes(ByVal Type As MailboxType, ByVal Reference As String, ByVal Mailbox As String) As MailboxCollection
            ' Reference and Mailbox are sent in quotes exactly as given, without MailboxEncoder.
            ' "*" lists every level below the reference.
            mailboxes_ = New MailboxCollection()
            If Type = MailboxType.All Then
                sendAsciiCommand("LIST """ & Reference & """ """ & Mailbox & """")
            Else
                sendAsciiCommand("LSUB """ & Reference & """ """ & Mailbox & """")
            End If
            Return mailboxes_
        End Function

        ''' <summary>
        ''' Gets the status of the specified mailbox.
        ''' </summary>
        ''' <param name="Mailbox">The mailbox to get the status for.</param>
        ''' <returns>A mailboxstatus object containing information about the
        ''' selected mailbox.</returns>
        Public Function GetMailboxStatus(ByVal Mailbox As String) As MailboxStatus
            Mailbox = MailboxEncoder.Encode(Mailbox)

            ' status_ catches the untagged STATUS reply in recordData and is cleared before
            ' returning.
            status_ = New MailboxStatus()
            If isQuoted(Mailbox) Then
                Try
                    operating_ = True
                    Dim tag As Integer = nextTag()
                    ' The name goes as a literal after a "+" continuation. The item list and CRLF
                    ' follow in a separate send.
                    If sendIncomplete(tag.ToString() + " STATUS {" + Mailbox.Length.ToString() + "}", tag) Then
                        proto_.send(Mailbox, True, encoding_)
                        proto_.send(" (UIDNEXT MESSAGES RECENT UIDVALIDITY UNSEEN)" + ControlChars.CrLf, False)
                        readResponse(tag)
                    Else
                        ' error condition
                        If response_.StartsWith("NO") Then
                            Throw New IMAP4NoException(response_)
                        ElseIf response_.StartsWith("BAD") Then
                            Throw New IMAP4BadException(response_)
                        End If
                    End If
                Finally
                    operating_ = False
                End Try

            Else
                sendAsciiCommand("STATUS " + Mailbox + " (UIDNEXT MESSAGES RECENT UIDVALIDITY UNSEEN)")
            End If
            Dim m As MailboxStatus = status_
            status_ = Nothing
            Return m
        End Function

        ''' <summary>
        ''' True for a backslash, a quote, a space or any character above 127. Such names are sent
        ''' as {n} literals instead of bare atoms.
        ''' </summary>
        Private Function isQuoted(ByVal s As String) As Boolean
            If s.IndexOf("\"c) <> -1 Then Return True
            If s.IndexOf(ControlChars.Quote) <> -1 Then Return True
            If s.IndexOf(" "c) <> -1 Then Return True
            Dim c As CharEnumerator = s.GetEnumerator()
            Do While c.MoveNext()
                If Convert.ToInt32(c.Current) > 127 Then Return True
            Loop
            Return False
        End Function

        ''' <summary>
        ''' Raises the log event and then appends the line to the log file, if one is set. The file
        ''' is opened and closed on each call, and the line is written without its leading and
        ''' trailing CR/LF.
        ''' </summary>
        Private Sub Log(ByVal s As String)
            RaiseEvent logEvent_(s)
            If logfile_.Length > 0 AndAlso logfile_.Trim() <> "" Then
                Dim lf As FileStream = Nothing
                Dim wr As StreamWriter = Nothing
                Try
                    lf = File.Open(logfile_, FileMode.Append, FileAccess.Write, FileShare.Read)
                    wr = New StreamWriter(lf)
                    wr.WriteLine(s.Trim(New Char() {ControlChars.Cr, ControlChars.Lf}))
                Catch
                    ' A failure to write the log file is ignored so that logging never stops a
                    ' command.
                    Return
                Finally
                    If wr IsNot Nothing Then
                        wr.Close()
                    End If
                    If lf IsNot Nothing Then
                        lf.Close()
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Logs into an IMAP4 server as using the specified credentials and the LOGIN command.
        ''' </summary>
        ''' <param name="Account">Specifies the account name to use for the connection.</param>
        ''' <param name="Password">Specifies the password to use for the connection.</param>
        Public Sub Login(ByVal Account As String, ByVal Password As String)
            Login(Account, Password, IMAP4AuthMode.Plain)
        End Sub

        ''' <summary>
        ''' Logs into an IMAP4 server as using the specified credentials and the specified
        ''' authentication mechanism.
        ''' </summary>
        ''' <param name="Account">Specifies the account name to use for the connection.</param>
        ''' <param name="Password">Specifies the password to use for the connection.</param>
        ''' <param name="AuthMode">Specifies the type of authentication mechanism to use.
        ''' See the <seealso cref="IMAP4AuthMode">IMAP4AuthMode</seealso> enumeration for
        ''' more information on the supported authentication options.</param>
        ''' 
        ''' <example>
        '''    To connect to the server using CRAM-MD5:
        '''    
        '''    <code>
        '''    c.Login(username, password, IMAP4AuthMode.CramMD5)
        '''    </code>
        ''' </example>
        ''' <seealso cref="IMAP4AuthMode">IMAP4AuthMode Enumeration</seealso>
        Public Sub Login(ByVal Account As String, ByVal Password As String, ByVal AuthMode As IMAP4AuthMode)
            If AuthMode = IMAP4AuthMode.AuthLogin Then
                authLogin(Account, Password)
                Return
            End If
            If AuthMode = IMAP4AuthMode.CramMD5 Then
                cramLogin(Account, Password)
                Return
            End If
            plainLogin(Account, Password)
        End Sub

        ''' <summary>
        ''' Logs out and closes the selected mailbox
        ''' </summary>
        Public Sub Logout()
            ' The connection is closed and replaced even when LOGOUT fails. A Shutdown error does
            ' not stop Close.
            Try
                sendAsciiCommand("LOGOUT")
            Finally
                Dim savedTimeOut As Integer = Me.TimeOut
                Try
                    Try
                        proto_.Shutdown(SocketShutdown.[Both])
                    Catch
                    End Try
                Finally
                    proto_.Close()
                End Try
                proto_ = New BasicInterface()
                Me.TimeOut = savedTimeOut
            End Try
        End Sub

        Private Function nextTag() As Integer
            Dim t As Integer = tag_
            tag_ += 1
            Return t
        End Function

        ''' <summary>
        ''' Returns no value
        ''' </summary>
        Public Sub NOOP()
            sendAsciiCommand("NOOP")
        End Sub

        ''' <summary>
        ''' Parses one address (name adl mailbox host) or NIL. The address is mailbox@host, and a
        ''' NIL part gives an empty side.
        ''' </summary>
        Private Function parseAddress(ByRef line As String, ByVal r As StreamReader) As Address
            Dim addr As New Address()
            If line.Chars(0) = "n"c OrElse line.Chars(0) = "N"c Then
                line = line.Substring(3)
                Return addr
            End If
            line = line.Substring(1)
            addr.name = decodeParameter(parseList(line, r))
            addr.routeAddr = parseList(line, r)
            Dim username As String = parseList(line, r)
            Dim domain As String = parseList(line, r)
            addr.address = username & "@" & domain
            Return addr
        End Function

        ''' <summary>
        ''' Parses an address list ((…)(…)) or NIL and leaves line after the list's closing ')'.
        ''' </summary>
        Private Function parseAddresses(ByRef line As String, ByVal r As StreamReader) As AddressCollection
            Dim ret As New AddressCollection()
            Dim c As Integer = 0
            Do While c < line.Length AndAlso line.Chars(c) = " "c
                c += 1
            Loop
            If line.Chars(c) = "n"c OrElse line.Chars(c) = "N"c Then
                line = line.Substring(c + 3)
                Return ret
            End If
            ' Skips the list's opening '('.
            c += 1
            line = line.Substring(c)
            c = 0
            Do While c < line.Length AndAlso line.Chars(c) = "("c
                ret.Add(parseAddress(line, r))
                c += 1
                Do While c < line.Length AndAlso line.Chars(c) = " "c
                    ' After parseAddress, line starts at the address's ')'. c moves past it and
                    ' any spaces to the next '(' if there is one.
                    c += 1
                Loop
                line = line.Substring(c)
                c = 0
            Loop ' while
            ' Skips the closing ')' of the whole list.
            c += 1
            Do While c < line.Length AndAlso line.Chars(c) = " "c
                c += 1
            Loop
            line = line.Substring(c)
            Return ret
        End Function

        ''' <summary>
        ''' The fields are read in ENVELOPE order: date, subject, from, sender, reply-to, to, cc,
        ''' bcc, in-reply-to, message-id.
        ''' </summary>
        Private Function parseEnvelope(ByRef line As String, ByVal r As StreamReader, ByVal env As Envelope) As Integer
            env.date = New Message.Parse.MailDate(parseList(line, r))
            env.subject = decodeParameter(parseList(line, r))
            env.from = parseAddresses(line, r)
            env.sender = parseAddresses(line, r)
            env.replyTo = parseAddresses(line, r)
            env.to = parseAddresses(line, r)
            env.cc = parseAddresses(line, r)
            env.bcc = parseAddresses(line, r)
            env.inReplyTo = parseList(line, r)
            env.messageID = parseList(line, r)

            ' Removes the envelope's closing ')' and the spaces after it, and any more ')'
            ' characters directly following.
            While line.Length > 0 AndAlso (line.Chars(0) = " "c OrElse line.Chars(0) = ")"c)
                line = line.Remove(0, 1)
            End While

            Return 0
        End Function

        ''' <summary>
        ''' Handles one untagged "n FETCH (...)" line. Items are read in a loop and stored in
        ''' cache_. Literal bodies are streamed to stream_, and a body structure goes to s_.
        ''' </summary>
        Private Function parseFetchResponse(ByRef line As String, ByVal r As StreamReader) As Integer
            Dim pos As Integer = line.ToLower().IndexOf("fetch")
            ' For "12 FETCH (" pos is 3, and Substring(0, 2) gives the message number "12".
            Dim id As Integer = System.Convert.ToInt32(line.Substring(0, pos - 1))

            ' Skips "FETCH" and its space, so parsing starts at the item list's '('.
            line = line.Substring(pos + 6)
            ' The cache is kept while the same message number repeats. Items split over several
            ' FETCH responses for one message are merged, and a new number starts fresh.
            If cache_.no_ <> id Then
                cache_ = New CachedMessage()
            End If
            cache_.no_ = id
            Dim c As Integer = 0
            Dim lowercase As String = line.ToLower()
            Do While c < line.Length
                If line.Chars(c) <> " "c Then
                    ' The order of these tests matters. "rfc822.size" and "rfc822.header" must
                    ' come before "rfc822", "body[header.fields" before "body[", and
                    ' "bodystructure"/"body" last. Otherwise a shorter name would take the longer
                    ' item.
                    If lowercase.Substring(c).StartsWith("flags") Then
                        line = line.Substring(c + "flags".Length)
                        cache_.flags_ = parseList(line, r)
                        lowercase = line.ToLower()
                        c = 0
                        RaiseEvent ServerMessage(EventType.Flags, id, cache_.flags_, cache_.flags_)
                    ElseIf lowercase.Substring(c).StartsWith("rfc822.size") Then
                        line = line.Substring(c + "rfc822.size".Length)
                        cache_.size_ = System.Convert.ToInt32(parseList(line, r))
                        lowercase = line.ToLower()
                        c = 0
                    ElseIf lowercase.Substring(c).StartsWith("internaldate") Then
                        line = line.Substring(c + "internaldate".Length)
                        cache_.date_ = parseList(line, r).Trim()
                        lowercase = line.ToLower()
                        c = 0
                    ElseIf lowercase.Substring(c).StartsWith("uid") Then
                        line = line.Substring(c + "uid".Length)
                        cache_.uid_ = System.Convert.ToUInt32(parseList(line, r))
                        lowercase = line.ToLower()
                        c = 0
                    ElseIf lowercase.Substring(c).StartsWith("envelope") Then
                        Dim E As New Envelope()
                        ' Skips "envelope" plus one character, then the spaces and the envelope's
                        ' '(' itself.
                        c += 9
                        Do While line.Chars(c) = " "c OrElse line.Chars(c) = "("c
                            c += 1
                        Loop
                        line = line.Substring(c)
                        parseEnvelope(line, r, E)
                        lowercase = line.ToLower()
                        c = 0
                        cache_.envelope_ = E
                    ElseIf lowercase.Substring(c).StartsWith("rfc822.header") Then
                        c += ("rfc822.header").Length
                        line = line.Substring(c)
                        c = 0
                        ' A null reader makes parseList return only the literal's count. download
                        ' then copies exactly that many characters to stream_, and ReadLine takes
                        ' what follows the literal on that line.
                        Dim len As Integer = System.Convert.ToInt32(parseList(line, Nothing))
                        download(r, len, stream_, DownloadStatusEvent)
                        line = r.ReadLine()
                        Log(line)
                        lowercase = line.ToLower()
                    ElseIf lowercase.Substring(c).StartsWith("rfc822") OrElse lowercase.Substring(c).StartsWith("body[]") Then
                        ' "body[]" has the same length as "rfc822" (6), so one skip serves both
                        ' item names.
                        c += "rfc822".Length
                        line = line.Substring(c)
                        c = 0
                        Dim len As Integer = System.Convert.ToInt32(parseList(line, Nothing))
                        download(r, len, stream_, DownloadStatusEvent)
                        line = r.ReadLine()
                        Log(line)
                        lowercase = line.ToLower()
                    ElseIf lowercase.Substring(c).StartsWith("body[header.fields") Then
                        Dim pt As Integer = line.IndexOf("]", c)
                        If pt <> -1 Then
                            line = line.Remove(0, pt + 1).Trim()
                            ' Here the reader is passed, so the header-field literal is read into
                            ' memory rather than to the output stream.
                            cache_.header_fields_ = parseList(line, r).Trim()
                        End If
                        lowercase = line.ToLower()
                    ElseIf lowercase.Substring(c).StartsWith("body[") Then
                        Dim pt As Integer = line.IndexOf("]", c)
                        If pt <> -1 Then
                            line = line.Remove(0, pt + 1)
                        End If
                        Dim size_value As String = parseList(line, Nothing).Trim()

                        Dim len As Integer = 0

                        ' An empty size value (NIL or no literal) means nothing is downloaded.
                        If size_value <> "" Then

                            len = System.Convert.ToInt32(size_value)
                            download(r, len, stream_, DownloadStatusEvent)
                            line = r.ReadLine()
                            ' A blank line right after the literal is skipped once, so the rest of
                            ' the response is not lost.
                            If line = "" Then
                                line = r.ReadLine()
                            End If
                            Log(line)
                        End If
                        lowercase = line.ToLower()

                    Else
                        If (lowercase.Substring(c).StartsWith("bodystructure")) OrElse (line.Substring(c).StartsWith("body")) Then
                            Dim intval As Integer = -1
                            Dim flag As String = ""
                            If lowercase.Substring(c).StartsWith("bodystructure") Then
                                ' 15 covers "BODYSTRUCTURE (" and 6 covers "BODY (", so
                                ' parseBodyStructurePart starts just inside the structure's
                                ' opening '('.
                                line = line.Remove(0, 15 + c)
                            Else
                                line = line.Remove(0, 6 + c)
                            End If
                            s_ = CType(parseBodyStructurePart(line, flag, intval, r), BodyStructurePart)
                            c = 0
                            lowercase = line.ToLower()
                        End If
                        ' Characters that start no known item are stepped over one at a time.
                        c += 1
                    End If
                Else
                    c += 1
                End If
            Loop ' while
            ' An envelope is recorded only when one was parsed and a GetEnvelopes call has set
            ' envelopes_. Other fetches leave the cache for a later response about the same
            ' message.
            If cache_.envelope_ Is Nothing OrElse envelopes_ Is Nothing Then
            Else
                cache_.envelope_.messageNumber = cache_.no_
                If cache_.date_ IsNot Nothing Then
                    cache_.envelope_.internalDate = Message.Parse.MailDate.FromString(cache_.date_)
                End If
                cache_.envelope_.uniqueID = cache_.uid_
                cache_.envelope_.flags = FlagData.FromString(cache_.flags_)
                cache_.envelope_.size = cache_.size_
                cache_.envelope_.header = cache_.header_fields_
                ' Only the first X-Priority value is kept. When the header is missing, the
                ' priority is "".
                Dim xp As String() = cache_.envelope_.GetHeaderField("x-priority")
                If xp IsNot Nothing Then
                    cache_.envelope_.priority = xp(0)
                Else
                    cache_.envelope_.priority = ""
                End If
                envelopes_.Add(cache_.envelope_)
                ' A fresh envelope replaces the added one, so a later response about the same
                ' message cannot change the stored object.
                cache_.envelope_ = New Envelope()
                ' reset
            End If
            Return 0
        End Function


        ''' <summary>
        ''' Tokenizer for one item of an IMAP response. It trims leading spaces, reads one item, and
        ''' cuts it plus any trailing spaces off the front of line, which is ByRef. The first
        ''' character decides how: '[' for a bracketed section, '"' for a quoted string, '{' for a
        ''' literal, N for NIL, '(' for a list, and a digit for a number. Anything else returns ""
        ''' and leaves line untouched, so callers must remove such characters themselves.
        ''' </summary>
        Private Function parseList(ByRef line As String, ByVal r As StreamReader) As String
            line = line.TrimStart(New Char() {" "c})
            Dim startPos As Integer = 0, endPos As Integer = 0, length As Integer = 0, nestLevel As Integer = 0
            If line.Length <= 0 Then
                Return ""
            End If

            Select Case line.Chars(startPos)
                Case "["c
                    startPos += 1
                    endPos = startPos
                    Do While endPos < line.Length
                        If line.Chars(endPos) = "]"c AndAlso nestLevel <= 0 Then
                            Exit Do
                        End If
                        If line.Chars(endPos) = "["c Then
                            nestLevel += 1
                        End If
                        If line.Chars(endPos) = "]"c Then
                            nestLevel -= 1
                        End If
                        endPos += 1
                    Loop ' while
                    length = endPos - startPos
                    Dim m As String = line.Substring(startPos, length)
                    If endPos < line.Length Then
                        endPos += 1
                    End If

                    Do While endPos < line.Length AndAlso line.Chars(endPos) = " "c
                        endPos += 1
                    Loop ' while
                    line = line.Remove(0, endPos).TrimStart(New Char() {" "c})
                    Return m


                Case """"c
                    startPos += 1
                    endPos = startPos
                    Dim prevchar As Integer = 0
                    Dim curchar As Integer = 0
                    Do
                        ' The loop stops at a quote that is not escaped, or at a NUL character. A
                        ' quote after a backslash does not end the string unless that backslash
                        ' was itself escaped. For the text a\\" the string ends at the final
                        ' quote.
                        If (line.Chars(endPos) = """"c OrElse line.Chars(endPos) <= ChrW(0)) AndAlso (line.Chars(endPos) <> """"c OrElse prevchar <> &H5C OrElse line.Chars(endPos) <= ChrW(0)) Then
                            Exit Do
                        End If
                        prevchar = AscW(line.Chars(endPos))
                        endPos += 1
                        ' After a doubled backslash prevchar is cleared, so the second backslash
                        ' cannot escape the quote that follows it.
                        If prevchar = &H5C Then
                            If curchar = &H5C Then
                                prevchar = 0
                            End If
                        End If
                        curchar = prevchar
                    Loop ' while

                    length = endPos - startPos

                    Dim m As String = line.Substring(startPos, length)
                    ' The escapes are removed only after the end is found, so \" becomes " and \\
                    ' becomes \ in the returned value.
                    m = m.Replace("\""", """").Replace("\\", "\")
                    startPos = endPos
                    If startPos <> line.Length Then
                        startPos += 1
                    End If
                    Do While startPos < line.Length AndAlso line.Chars(startPos) = " "c
                        startPos += 1
                    Loop ' while
                    line = line.Substring(startPos)
                    Return m

                ' For a literal such as {42}, m is first the count text "42".
                Case "{"c
                    startPos += 1
                    endPos = startPos
                    Do While endPos < line.Length
                        If line.Chars(endPos) = "}"c AndAlso nestLevel <= 0 Then
                            Exit Do
                        End If
                        If line.Chars(endPos) = "{"c Then
                            nestLevel += 1
                        End If
                        If line.Chars(endPos) = "}"c Then
                            nestLevel -= 1
                        End If
                        endPos += 1
                    Loop ' while
                    length = endPos - startPos
                    Dim m As String = line.Substring(startPos, length)
                    If endPos <> line.Length Then
                        endPos += 1

                        ' With no reader, the count text itself is returned and nothing is read.
                        ' parseFetchResponse relies on this to get a literal's length and then
                        ' stream its bytes to a file instead of into a string.
                        If r Is Nothing Then
                            Do While endPos < line.Length AndAlso line.Chars(endPos) = " "c
                                endPos += 1
                            Loop ' while
                            line = line.Substring(endPos)
                            Log(m)
                            Return m
                        End If
                    End If
                    ' With a reader, exactly that many characters are read into memory. The rest
                    ' of that physical line then becomes the new line, so the caller continues
                    ' parsing after the literal.
                    If r IsNot Nothing Then
                        length = System.Convert.ToInt32(m)
                        ' A negative count is refused. A count that is not a number makes
                        ' Convert.ToInt32 throw FormatException.
                        If length < 0 Then
                            Throw New IMAP4ProtocolException("Invalid literal size: " & m)
                        End If
                        Dim literal As New StringBuilder()
                        Dim buffer() As Char = New Char(4095) {}
                        Dim remaining As Integer = length
                        Do While remaining > 0
                            Dim read As Integer = r.Read(buffer, 0, Math.Min(buffer.Length, remaining))
                            ' If the stream ends early, the literal is returned short rather than
                            ' blocking.
                            If read <= 0 Then
                                Exit Do
                            End If
                            literal.Append(buffer, 0, read)
                            remaining -= read
                        Loop
                        m = literal.ToString()
                        Log(m)
                        line = r.ReadLine().TrimStart(New Char() {" "c})
                        Log(line)
                    End If
                    Return m


                ' NIL is skipped by its three letters and returned as "". An empty string
                ' therefore stands for both NIL and "".
                Case "N"c, "n"c
                    line = line.Substring(3)
                    line = line.TrimStart(New Char() {" "c})
                    Return ""

                ' Returns the list's contents without the outer parentheses. Parentheses inside
                ' quoted strings are not counted, so ("a)" b) yields "a)" b.
                Case "("c
                    startPos += 1
                    endPos = startPos
                    Do While endPos <> line.Length AndAlso (line.Chars(endPos) <> ")"c OrElse nestLevel > 0)
                        If line.Chars(endPos) = """"c Then
                            endPos += 1
                            Do While endPos < line.Length AndAlso line.Chars(endPos) <> """"c
                                endPos += 1
                            Loop ' while
                        End If
                        If line.Chars(endPos) = "("c Then
                            nestLevel += 1
                        End If
                        If line.Chars(endPos) = ")"c Then
                            nestLevel -= 1
                        End If
                        endPos += 1

                    Loop ' while

                ' These characters end a list or are not values. "" is returned and the character
                ' is left for the caller to remove.
                Case ")"c, "*"c, "+"c, ","c, "-"c, "."c, "/"c
                    Return ""

                Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                    endPos = startPos
                    ' Only the leading digits are taken. With 123) the result is "123" and line
                    ' keeps the ")".
                    Do While endPos <> line.Length AndAlso line.Chars(endPos) <> " "c AndAlso Char.IsDigit(line.Chars(endPos))
                        endPos += 1
                    Loop ' while
                    length = endPos - startPos
                    Dim m As String = line.Substring(startPos, length)
                    Do While endPos < line.Length AndAlso line.Chars(endPos) = " "c
                        endPos += 1
                    Loop ' while

                    line = line.Remove(0, endPos).TrimStart(New Char() {" "c})
                    Return m
                Case Else
                    Return ""
            End Select
            ' Only the '(' case reaches this point. endPos is at the matching ')', which is
            ' skipped together with the spaces after it.
            length = endPos - startPos
            Dim res As String = line.Substring(startPos, length)
            If line.Length <> endPos Then
                endPos += 1
                Do While endPos < line.Length AndAlso line.Chars(endPos) = " "c
                    endPos += 1
                Loop ' while
            End If
            line = line.Substring(endPos).TrimStart(New Char() {" "c})
            Return res
        End Function

        ''' <summary>
        ''' The text is lowercased first, and each code runs from just after its keyword to the
        ''' first ']'. For "[UNSEEN 12]" unseen_ becomes 12.
        ''' </summary>
        Private Function parseUntaggedOK(ByVal str As String) As Integer
            Dim start As Integer, length As Integer
            str = str.ToLower()
            If str.IndexOf("unseen") <> -1 Then
                start = str.IndexOf("unseen") + "unseen".Length
                length = str.IndexOf("]")
                If length = -1 Then
                    length = str.Length
                End If
                ' Convert.ToInt32 throws for text that is not a number, and OverflowException for
                ' values above Int32.MaxValue.
                unseen_ = Convert.ToInt32(str.Substring(start, length - start).Trim())
            End If
            If str.IndexOf("uidvalidity") <> -1 Then
                start = str.IndexOf("uidvalidity") + "uidvalidity".Length
                length = str.IndexOf("]")
                If length = -1 Then
                    length = str.Length
                End If
                uidValidity_ = Convert.ToInt32(str.Substring(start, length - start).Trim())
            End If
            If str.IndexOf("permanentflags") <> -1 Then
                ' 15 skips "permanentflags" plus the space after it.
                start = str.IndexOf("permanentflags") + 15
                length = str.IndexOf("]")
                If length = -1 Then
                    length = str.Length
                End If
                Dim result As String = str.Substring(start, length - start)
                ' The flags are stored lowercased and without the surrounding parentheses, for
                ' example "\deleted \seen \*".
                permanentFlags_ = result.Trim().TrimStart(New Char() {"("c}).TrimEnd(New Char() {")"c})
            End If
            Return 0
        End Function

        ''' <summary>
        ''' LOGIN with plain arguments when neither needs quoting. Otherwise each argument goes as a
        ''' literal after its own "+" continuation.
        ''' </summary>
        Private Sub plainLogin(ByVal Account As String, ByVal Password As String)
            If (Not isQuoted(Account)) AndAlso (Not isQuoted(Password)) Then
                sendAsciiCommand("LOGIN " + Account + " " + Password)
                Return
            End If
            operating_ = True
            Dim tag As Integer = nextTag()
            Try
                If sendIncomplete(tag.ToString() + " LOGIN {" + Account.Length.ToString() + "}", tag) Then
                    proto_.send(Account, True, encoding_)
                    proto_.send(" ", False)
                    ' Only the account is logged. The password line says "Sending Password....".
                    Log("LOGIN: " + Account)
                    If sendIncomplete("{" + Password.Length.ToString() + "}", tag) Then
                        proto_.send(Password, True, encoding_)
                        proto_.send(ControlChars.CrLf, False)
                        Log("Sending Password....")
                    Else
                        If response_.StartsWith("NO") Then
                            Throw New IMAP4NoException(response_)
                        ElseIf response_.StartsWith("BAD") Then
                            Throw New IMAP4BadException(response_)
                        End If
                    End If
                    readResponse(tag)
                Else
                    If response_.StartsWith("NO") Then
                        Throw New IMAP4NoException(response_)
                    ElseIf response_.StartsWith("BAD") Then
                        Throw New IMAP4BadException(response_)
                    End If
                End If
            Finally
                operating_ = False
            End Try
        End Sub

        ''' <summary>
        ''' Waits for the tagged reply, raises an ALERT event, and throws on NO or BAD. Data from
        ''' untagged lines is left in response_ and the other fields.
        ''' </summary>
        Private Function readResponse(ByVal tag As Integer) As String
            Dim data As String = ""
            Dim line As String = readTaggedResponse(tag)
            If line Is Nothing Then
                Throw New IMAP4ProtocolException("Tag not received.")
            End If
            ' Strips the tag digits and spaces so the status word starts the line.
            Do While line.Length > 0
                If (line.Chars(0) <> " "c) AndAlso (Not Char.IsDigit(line.Chars(0))) Then
                    Exit Do
                End If
                line = line.Remove(0, 1)
            Loop ' while

            Dim alert As Integer = line.IndexOf("ALERT")
            If alert <> -1 Then
                    ' The text after the "]" that closes the ALERT code.
                    Dim endbrack As Integer = line.IndexOf("]", alert)
                    Dim message As String = line.Substring(alert + 5).Trim()
                    If endbrack <> -1 Then
                        message = line.Substring(endbrack + 1).Trim()
                    End If
                RaiseEvent ServerMessage(EventType.Alert, 0, message, Nothing)
            End If
            If line.StartsWith("NO") Then
                Throw New IMAP4NoException(line)
            End If
            If line.StartsWith("BAD") Then
                Throw New IMAP4BadException(line)
            End If
            Return data
        End Function

        ''' <summary>
        ''' Reads lines until the one starting with this command's tag and returns it. Untagged
        ''' lines met on the way go to recordData. An empty line or end of stream returns Nothing.
        ''' </summary>
        Private Function readTaggedResponse(ByVal tag As Integer) As String
            Dim r As StreamReader = proto_.getReader()
            Dim line As String = r.ReadLine()
            Do While line IsNot Nothing AndAlso line.Length > 0
                Log(line)
                If line.StartsWith(tag.ToString()) Then
                    Return line
                End If
                ' Removes the two-character prefix such as "* ". TrimStart with Nothing trims
                ' white space.
                line = line.Substring(2).TrimStart(DirectCast(Nothing, Char()))
                recordData(line, r)
                line = r.ReadLine()
            Loop ' while

            Return Nothing
        End Function

        ''' <summary>
        ''' Dispatches one untagged line, with "* " already removed, and stores its data in fields.
        ''' Keywords are tested in a fixed order. The first match returns, except for FETCH.
        ''' </summary>
        Private Function recordData(ByVal line As String, ByVal r As StreamReader) As Integer
            Dim expL As String() = Nothing
            ' Every untagged line clears response_. Search and Sort therefore return what the last
            ' untagged line of their command captured.
            response_ = ""
            Do While line.Length > 0
                Dim ratio As String = line.ToLower()
                ' Matches anywhere in the line. For "3 EXPUNGE" the ServerMessage event reports
                ' message 3.
                If ratio.IndexOf("expunge") <> -1 Then
                    expL = line.Split(New Char() {" "c})
                    If expL.GetUpperBound(0) > 0 Then
                        Dim num As Integer = System.Convert.ToInt32(CStr(expL.GetValue(0)))
                        RaiseEvent ServerMessage(EventType.Expunge, num, Nothing, Nothing)
                    End If
                    Return 0
                End If
                If ratio.StartsWith("search") Then
                    If line.Length > 6 Then
                        ' "SEARCH 2 5 9" leaves "2 5 9". A bare "SEARCH" (no matches) leaves "".
                        response_ = line.Substring(7)
                    Else
                        response_ = ""
                    End If
                    Return 0
                End If
                If ratio.StartsWith("flags") Then
                    response_ = line.Substring(6)

                    RaiseEvent ServerMessage(EventType.PermanentFlags, 0, response_, Nothing)
                    Return 0
                End If
                If ratio.StartsWith("sort") Then
                    response_ = line.Substring(5)
                    Return 0
                End If
                If ratio.StartsWith("ok") Then
                    response_ = line
                    If line.Length >= 3 Then
                        ' Passes the text after "OK " so response codes such as [UNSEEN n] update
                        ' the mailbox fields.
                        parseUntaggedOK(line.Substring(3))
                        RaiseEvent ServerMessage(EventType.OK, 0, response_, Nothing)
                    End If
                    Return 0
                End If
                If ratio.StartsWith("bye") Then
                    RaiseEvent ServerMessage(EventType.Bye, 0, line, Nothing)
                    Return 0
                End If
                If ratio.StartsWith("capability") Then
                    response_ = line.Substring(11)
                    RaiseEvent ServerMessage(EventType.Capability, 0, response_, Nothing)
                    Return 0
                End If
                If ratio.StartsWith("status") Then
                    ' For STATUS "Sent Items" (MESSAGES 4), characters are gathered until '(' with
                    ' the quotes dropped. The name becomes "Sent Items" and the data "MESSAGES 4".
                    ' The name is not passed through MailboxDecoder.
                    line = line.Remove(0, 7)
                    Dim statusData As String = ""
                    Dim mailboxName As String = ""
                    Do While True
                        If line.Chars(0) = "("c OrElse line.Chars(0) = "{"c Then
                            mailboxName = mailboxName.Trim()

                            ' A mailbox name sent as a literal is read whole with parseList before
                            ' the status list.
                            If line.Chars(0) = "{"c Then
                                mailboxName = parseList(line, r)
                            End If
                            statusData = parseList(line, r)
                            ' The data is kept only while GetMailboxStatus has status_ set.
                            If Me.status_ IsNot Nothing Then
                                status_.parse(statusData, mailboxName)
                            End If
                            Return 0
                        Else
                            If line.Chars(0) <> """"c Then
                                mailboxName += [line].Chars(0).ToString()
                            End If
                        End If
                        line = line.Remove(0, 1)
                    Loop
                End If
                If ratio.StartsWith("list") OrElse ratio.StartsWith("lsub") Then
                    ' Five characters cover both "LIST " and "LSUB ". For LIST (\HasNoChildren)
                    ' "/" INBOX this gives flags "\HasNoChildren", delimiter "/" and name INBOX.
                    line = line.Substring(5)
                    Dim l As Mailbox = New Mailbox()
                    l.Flags = parseList(line, r)
                    l.Delimeter = parseList(line, r)
                    If line.Chars(0) = "{"c OrElse line.Chars(0) = """"c Then
                        l.Name = MailboxDecoder.Decode(parseList(line, r))
                    Else
                        l.Name = MailboxDecoder.Decode(line)
                    End If
                    ' mailboxes_ must have been set by GetMailboxes before a LIST or LSUB reply
                    ' arrives.
                    mailboxes_.Add(l)
                    Return 0
                End If
                If ratio.IndexOf("fetch") <> -1 Then

                    parseFetchResponse(line, r)
                    If line.Length > 0 Then
                        line = line.Remove(0, 1)
                    End If
                Else
                    ' "5 RECENT" and "5 EXISTS" carry the count before the keyword. pos - 1
                    ' excludes the space.
                    If ratio.IndexOf("recent") <> -1 Then
                        Dim pos As Integer = ratio.IndexOf("recent")
                        recentCount_ = System.Convert.ToInt32(ratio.Substring(0, pos - 1), 10)

                        RaiseEvent ServerMessage(EventType.Recent, 0, recentCount_, 0)
                        Return 0
                    End If
                    If ratio.IndexOf("exists") <> -1 Then
                        Dim pos As Integer = ratio.IndexOf("exists")
                        messagesCount_ = System.Convert.ToInt32(line.Substring(0, pos - 1), 10)

                        RaiseEvent ServerMessage(EventType.Exists, 0, messagesCount_, 0)
                        Return 0
                    End If
                    ' Text with no known keyword is consumed one character at a time, so a keyword
                    ' later in the line can still match.
                    If line.Length > 0 Then
                        line = line.Remove(0, 1)

                    End If
                End If
            Loop ' while
            Return 0
        End Function

        Public Sub RenameMailbox(ByVal Old As String, ByVal [New] As String)
            Old = MailboxEncoder.Encode(Old)
            [New] = MailboxEncoder.Encode([New])

            ' Both names go as literals if either one needs quoting, each after its own
            ' continuation.
            If isQuoted([New]) OrElse isQuoted(Old) Then
                operating_ = True
                Dim tag As Integer = nextTag()
                Try
                    If sendIncomplete(tag.ToString() + " RENAME {" + Old.Length.ToString() + "}", tag) Then
                        proto_.send(Old, True, encoding_)
                        proto_.send(" ", False)
                        Log(Old)
                        If sendIncomplete("{" + [New].Length.ToString() + "}", tag) Then
                            proto_.send([New], True, encoding_)
                            proto_.send(ControlChars.CrLf, False)
                        Else
                            ' error
                            If response_.StartsWith("NO") Then
                                Throw New IMAP4NoException(response_)
                            ElseIf response_.StartsWith("BAD") Then
                                Throw New IMAP4BadException(response_)
                            End If
                        End If
                        readResponse(tag)
                    Else
                        ' error
                        If response_.StartsWith("NO") Then
                            Throw New IMAP4NoException(response_)
                        ElseIf response_.StartsWith("BAD") Then
                            Throw New IMAP4BadException(response_)
                        End If
                    End If
                Finally
                    operating_ = False
                End Try
            Else
                sendAsciiCommand("RENAME " + Old + " " + [New])
            End If
        End Sub

        ''' <summary>
        ''' Searchs for the specified search criteria and returns a space delimited string of 
        ''' Unique Identifiers
        ''' </summary>
        ''' <param name="Criteria">The search criteria to use. See RFC3501 section 6.4.4 for
        ''' more information on search criteria.</param>
        ''' <returns>A String containing a space delimited list of Unique Identifiers matching the search criteria</returns>
        Public Function [Search](ByVal Criteria As String) As String
            Return [Search]("US-ASCII", Criteria, MessageID.OrdinalPosition)
        End Function


        ''' <summary>
        ''' Searchs for the specified search criteria and returns a space delimited string of 
        ''' Unique Identifiers
        ''' </summary>
        ''' <param name="Criteria">The search criteria to use. See RFC3501 section 6.4.4 for
        ''' more information on search criteria.</param>
        ''' <param name="Type">The type of Message ID to use when executing the seach criteria.</param>
        ''' <returns>A String containing a space delimited list of Unique Identifiers matching the search criteria</returns>
        Public Function [Search](ByVal Criteria As String, ByVal Type As MessageID) As String
            Return [Search]("US-ASCII", Criteria, Type)
        End Function
        ''' <summary>
        ''' Searchs for the specified search criteria and returns a space delimited string of 
        ''' Unique Identifiers
        ''' </summary>
        ''' <param name="Charset">The specification of the CHARSET to use when parsing the the criteria</param>
        ''' <param name="Criteria">The search criteria to use. See RFC3501 section 6.4.4 for
        ''' more information on search criteria.</param>
        ''' <param name="Type">The type of Message ID to use when executing the seach criteria.</param>
        ''' <returns>A String containing a space delimited list of Unique Identifiers matching the search criteria</returns>
        Public Function [Search](ByVal Charset As String, ByVal Criteria As String, ByVal Type As MessageID) As String
            response_ = ""
            Dim command As String = ""
            If Type = MessageID.UID Then
                command = "UID "
            End If
            command += "SEARCH "
            ' The criteria are encoded with the named charset when .NET knows it. Otherwise the
            ' default encoding is used, while the command still names the given charset.
            Dim e As System.Text.Encoding = System.Text.Encoding.Default

            If Charset IsNot Nothing Then
                command = command + "CHARSET " + Charset + " "
                Try
                    e = System.Text.Encoding.GetEncoding(Charset)
                Catch
                End Try
            End If
            If Criteria IsNot Nothing Then
                command += Criteria
            End If
            sendCommand(command, e)
            Return response_
        End Function

        ''' <summary>
        ''' Selectsand opens the specified mailbox. This method locks the mailbox so no changes can be made
        ''' to it
        ''' </summary>
        ''' <param name="box">The name of the mailbox to open</param>
        Public Sub SelectMailbox(ByVal box As String)
            Dim command As String = Nothing
            box = MailboxEncoder.Encode(box)
            If box.IndexOf("\"c) <> -1 OrElse box.IndexOf(ControlChars.Quote) <> -1 OrElse box.IndexOf(" "c) <> -1 OrElse box.IndexOf(")"c) <> -1 OrElse box.IndexOf("("c) <> -1 Then
                command = "SELECT {" + box.Length.ToString() + "}" + ControlChars.CrLf + box
            Else
                command = "SELECT " + box
            End If
            ' The counters are cleared before SELECT so that they show only what the new mailbox's
            ' untagged replies report.
            unseen_ = 0
            messagesCount_ = 0
            recentCount_ = 0
            uidValidity_ = 0

            sendAsciiCommand(command)
        End Sub

        Private Function sendAsciiCommand(ByVal str As String) As String
            Return sendCommand(str, System.Text.Encoding.Default)
        End Function

        ''' <summary>
        ''' Every command goes through here. operating_ refuses a new command while a multi-step
        ''' exchange is running. After Cancel the error says the operation was cancelled instead of
        ''' reporting a lost connection.
        ''' </summary>
        Private Function sendCommand(ByVal str As String, ByVal enc As Encoding) As String
            If operating_ Then
                Throw New OperationInProgressException("Operation in progress.")
            End If

            If Not proto_.IsConnected() Then
                If isCancelled_ Then
                    Throw New IMAP4CancelException("The operation was cancelled.")
                Else
                    Throw New IMAP4ConnectionException("An IMAP4 connection is not established.")
                End If
            End If

            ' send the command immediately without waiting for the reply
            Dim tag As Integer = nextTag()
            ' The command is written before it is logged and the reply is read afterwards. Each
            ' command uses a new tag.
            proto_.send(tag.ToString() + " " + str + ControlChars.CrLf, True, enc)
            ' LOGIN arguments are masked in the log.
            If str.StartsWith("LOGIN ") Then
                Log(tag.ToString() & " LOGIN ****" & ControlChars.CrLf)
            Else
                Log(tag.ToString() & " " & str & ControlChars.CrLf)
            End If
            ' read the response
            Return readResponse(tag)
        End Function

        ''' <summary>
        ''' stream_ tells parseFetchResponse where to write literal bodies, and it is cleared after
        ''' the reply. A null output is allowed for fetches that carry no literal to save.
        ''' </summary>
        Private Sub sendFetchCommand(ByVal what As String, ByVal flags As String, ByVal output As Stream, ByVal id As MessageID)
            stream_ = output
            If id = MessageID.UID Then
                sendAsciiCommand("UID FETCH " + what + " " + flags)
            Else
                sendAsciiCommand("FETCH " + what + " " + flags)
            End If
            stream_ = Nothing

        End Sub

        ''' <summary>
        ''' Sends a command line ending in a literal count such as {12} and waits for the server's
        ''' "+" continuation before the literal may be sent. tag must be the tag already written
        ''' into str.
        ''' </summary>
        Private Function sendIncomplete(ByVal str As String, ByVal tag As Integer) As Boolean
            Log(str)
            proto_.send(str + ControlChars.CrLf, True)

            Dim r As StreamReader = proto_.getReader()
            Dim line As String = r.ReadLine()

            Do While line IsNot Nothing AndAlso line.Length > 0
                Log(line)
                ' A continuation means the server is ready for the literal.
                If line.StartsWith("+") Then
                    Return True
                End If
                ' A tagged reply instead means the command was refused. response_ keeps that reply
                ' without the tag, for example "NO …", so the caller can throw from it.
                If line.StartsWith(tag.ToString()) Then
                    response_ = line
                    Do While response_.Length > 0
                        If (response_.Chars(0) <> " "c) AndAlso (Not Char.IsDigit(response_.Chars(0))) Then
                            Exit Do
                        End If
                        response_ = response_.Remove(0, 1)
                    Loop
                    Return False
                End If
                ' Untagged lines arriving before the continuation are still recorded.
                line = line.Substring(2).Trim(DirectCast(Nothing, Char()))
                recordData(line, r)
                line = r.ReadLine()
            Loop
            Return False
        End Function

        ''' <summary>
        ''' Sets the permanent flags for the selected Message
        ''' </summary>
        ''' <param name="MessageSet">The message set to delete. Multiple ID's can be specified
        ''' by using a comma delimiter or the ':' character to specify a range of Message ID's
        ''' </param>
        ''' <param name="Type">The type of Message ID to use. This can be either an Ordinal
        ''' Position Number or a Unique Identifier</param>
        ''' <param name="Flags">The flags to apply to the Message(s)</param>
        Public Sub SetMessageFlags(ByVal MessageSet As String, ByVal Type As MessageID, ByVal Flags As FlagValues)
            SetMessageFlags(MessageSet, Type, FlagData.ToString(Flags), FlagAction.Replace, FlagOption.None)
        End Sub

        ''' <summary>
        ''' Sets the permanent flags for the specified message 
        ''' </summary>
        ''' <param name="MessageSet">The message set to delete. Multiple ID's can be specified
        ''' by using a comma delimiter or the ':' character to specify a range of Message ID's
        ''' </param>
        ''' <param name="Type">The type of Message ID to use. This can be either an Ordinal
        ''' Position Number or a Unique Identifier</param>
        ''' <param name="Flags">The flags to use when changing the Message's flags</param>
        ''' <param name="FlagAction">The method to use when setting, removing, or adding flags to
        ''' the current set of message flags</param>
        ''' <param name="FlagOptions">Any options to consider when changing the Message's flags</param>
        Public Sub SetMessageFlags(ByVal MessageSet As String, ByVal Type As MessageID, ByVal Flags As FlagValues, ByVal FlagAction As FlagAction, ByVal FlagOptions As FlagOption)
            SetMessageFlags(MessageSet, Type, FlagData.ToString(Flags), FlagAction, FlagOptions)
        End Sub

        Public Sub SetMessageFlags(ByVal MessageSet As String, ByVal Type As MessageID, ByVal Flags As String, ByVal Action As FlagAction, ByVal FlagOptions As FlagOption)
            Dim command As String = "STORE "
            If Type = MessageID.UID Then
                command = "UID STORE "
            End If
            command = command & MessageSet & " "

            If Action = FlagAction.Replace Then
                command = command & "FLAGS"
            ElseIf Action = FlagAction.Add Then
                command = command & "+FLAGS"
            ElseIf Action = FlagAction.Remove Then
                command = command & "-FLAGS"
            End If

            ' FlagOption is tested as a bit flag. The result reads, for example, "UID STORE 1:3
            ' +FLAGS.SILENT (\Seen)", so Flags must be a parenthesized list.
            If (FlagOptions And FlagOption.Silent) > 0 Then
                command = command & ".SILENT "
            Else
                command = command & " "
            End If

            command = command & Flags
            sendAsciiCommand(command)
        End Sub

        ''' <summary>
        ''' Sorts the current mailbox with the specified Search Criteria.
        ''' </summary>
        ''' <param name="SortFields">A space delimited string containing the criteria to sort the
        ''' mailbox by. Valid sort criteria are:
        ''' 
        ''' ARRIVAL: sorts by the date the message was received by the server
        ''' CC; sorts by the names of any CC recipients in the message
        ''' DATE: sorts by the date the message was sent
        ''' FROM: sorts by the names of the senders of the message
        ''' REVERSE: displays the sorted messages in reverse of the sorted order
        ''' SIZE: sorts by the size of the rfc822 message
        ''' SUBJECT: sorts by the subject of the message
        ''' TO: sorts by the names of any primary recipients for the message
        ''' </param>
        ''' <param name="Criteria">The search criteria to use. See RFC3501 section 6.4.4 for
        ''' more information on search criteria.</param>
        ''' <returns>A String containing a space delimited list of Unique Identifiers</returns>
        Public Function Sort(ByVal SortFields As String, ByVal Criteria As String) As String
            Return Sort(SortFields, Nothing, Criteria, MessageID.OrdinalPosition)
        End Function

        ''' <summary>
        ''' Sorts the current mailbox with the specified Search Criteria.
        ''' </summary>
        ''' <param name="SortFields">A space delimited string containing the criteria to sort the
        ''' mailbox by. Valid sort criteria are:
        ''' 
        ''' ARRIVAL: sorts by the date the message was received by the server
        ''' CC; sorts by the names of any CC recipients in the message
        ''' DATE: sorts by the date the message was sent
        ''' FROM: sorts by the names of the senders of the message
        ''' REVERSE: displays the sorted messages in reverse of the sorted order
        ''' SIZE: sorts by the size of the rfc822 message
        ''' SUBJECT: sorts by the subject of the message
        ''' TO: sorts by the names of any primary recipients for the message
        ''' </param>
        ''' <param name="Criteria">The search criteria to use. See RFC3501 section 6.4.4 for
        ''' more information on search criteria.</param>
        ''' <param name="Type">The type of Message ID to use when executing the seach criteria.</param>
        ''' <returns>A String containing a space delimited list of Unique Identifiers</returns>
        Public Function Sort(ByVal SortFields As String, ByVal Criteria As String, ByVal Type As MessageID) As String
            Return Sort(SortFields, Nothing, Criteria, Type)
        End Function

        ''' <summary>
        ''' Sorts the current mailbox with the specified Search Criteria.
        ''' </summary>
        ''' <param name="SortFields">A space delimited string containing the criteria to sort the
        ''' mailbox by. Valid sort criteria are:
        ''' 
        ''' ARRIVAL: sorts by the date the message was received by the server
        ''' CC; sorts by the names of any CC recipients in the message
        ''' DATE: sorts by the date the message was sent
        ''' FROM: sorts by the names of the senders of the message
        ''' REVERSE: displays the sorted messages in reverse of the sorted order
        ''' SIZE: sorts by the size of the rfc822 message
        ''' SUBJECT: sorts by the subject of the message
        ''' TO: sorts by the names of any primary recipients for the message
        ''' </param>
        ''' <param name="Charset">The CHARSET specification to use when processing the sort request.</param>
        ''' <param name="Criteria">The search criteria to use. See RFC3501 section 6.4.4 for
        ''' more information on search criteria.</param>
        ''' <param name="Type">The type of Message ID to use when executing the seach criteria.</param>
        ''' <returns>A String containing a space delimited list of Unique Identifiers</returns>
        Public Function Sort(ByVal SortFields As String, ByVal Charset As String, ByVal Criteria As String, ByVal Type As MessageID) As String
            response_ = ""
            Dim command As String = ""
            If Type = MessageID.UID Then
                command = command + "UID "
            End If
            ' SORT requires a charset. It defaults to US-ASCII, giving for example "SORT (DATE)
            ' US-ASCII ALL".
            command = command + "SORT (" + SortFields + ")"
            If Charset IsNot Nothing Then
                command = command + " " + Charset + " "
            Else
                command = command + " " + "US-ASCII" + " "
            End If
            If Criteria IsNot Nothing Then
                command += Criteria
            End If
            sendAsciiCommand(command)
            Return response_
        End Function

        Public Sub Subscribe(ByVal Mailbox As String)
            Mailbox = MailboxEncoder.Encode(Mailbox)
            Dim command As String = ""
            If isQuoted(Mailbox) Then
                command = "SUBSCRIBE {" + Mailbox.Length.ToString() + "}" + ControlChars.CrLf + Mailbox
            Else
                command = "SUBSCRIBE " + Mailbox
            End If
            sendAsciiCommand(command)
        End Sub

        Public Sub Unsubsribe(ByVal Mailbox As String)
            Mailbox = MailboxEncoder.Encode(Mailbox)
            Dim command As String = ""
            If isQuoted(Mailbox) Then
                command = "UNSUBSCRIBE {" + Mailbox.Length.ToString() + "}" + ControlChars.CrLf + Mailbox
            Else
                command = "UNSUBSCRIBE " + Mailbox
            End If
            sendAsciiCommand(command)

        End Sub

#Region " Properties "

        ''' <summary>
        ''' Gets or Sets the Encoding to use for the current connection
        ''' </summary>
        Public Property Encoding() As Encoding
            Get
                Return Me.encoding_
            End Get
            Set(ByVal value As Encoding)
                Me.encoding_ = value
            End Set
        End Property


        Public Property LogFile() As String
            Get
                Return logfile_
            End Get
            Set(ByVal value As String)
                logfile_ = value
            End Set
        End Property


        ''' <summary>
        ''' Gets the number of messages in the currently open mailbox
        ''' </summary>
        Public ReadOnly Property MessagesCount() As Integer
            Get
                Return messagesCount_
            End Get
        End Property


        ''' <summary>
        ''' Gets the permanent flags for the open mailbox
        ''' </summary>
        Public ReadOnly Property PermanentFlags() As String
            Get
                Return (permanentFlags_)
            End Get
        End Property

        ''' <summary>
        ''' Gets the recently added (recent) Messages in the open Mailbox
        ''' </summary>
        Public ReadOnly Property RecentCount() As Integer
            Get
                Return (recentCount_)
            End Get
        End Property


        ''' <summary>
        ''' Seconds. The transport stores milliseconds, for example 30000 ms reads as 30. Zero or
        ''' negative values are returned as they are.
        ''' </summary>
        Public Property TimeOut() As Integer
            Get
                Dim timeOutValue_ As Integer = proto_.GetTimeoutValue()
                If timeOutValue_ > 0 Then
                    timeOutValue_ \= 1000
                End If
                Return timeOutValue_
            End Get
            Set(ByVal value As Integer)
                proto_.SetTimeoutValue(value * 1000)
            End Set
        End Property


        ''' <summary>
        ''' Gets the UIDVALIDITY of an open Mailbox
        ''' </summary>
        Public ReadOnly Property UIDValidity() As Integer
            Get
                Return uidValidity_
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of Unseen Messages in the open Mailbox
        ''' </summary>
        Public ReadOnly Property Unseen() As Integer
            Get
                Return unseen_
            End Get
        End Property

#End Region

        Public Delegate Sub IMAP4ProtocolLog(ByVal s As String)

    End Class

End Namespace

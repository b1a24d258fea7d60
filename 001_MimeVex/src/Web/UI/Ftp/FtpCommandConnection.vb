Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Web.UI.Ftp

    ''' <summary>
    ''' The FTP command connection: sends commands, reads replies and sets up the data connection
    ''' for each transfer. One reader is kept for the life of the connection, so replies that
    ''' arrive together are never lost between two reads.
    ''' </summary>
    Public Class FtpCommandConnection

        Private Const defaultReceiveTimeout As Integer = 60000 ' milliseconds
        Private Const defaultSendTimeout As Integer = 60000 ' milliseconds

        Private _proxySettings As New Proxy.ProxySettings
        Private _receiveTimeout As Integer = defaultReceiveTimeout
        Private _sendTimeout As Integer = defaultSendTimeout
        Private _synchronizingObject As ISynchronizeInvoke

        ''' <summary>
        ''' Commands are written as BOM-less UTF-8, which is plain ASCII for ASCII text.
        ''' </summary>
        Private Shared ReadOnly encoding As New UTF8Encoding(False)

        Private tcpClient As TcpClient
        Private reader As StreamReader
        ''' <summary>
        ''' Send and Receive lock separately, so ABOR can be sent while another thread waits for a
        ''' reply.
        ''' </summary>
        Private ReadOnly sendLock As New Object
        Private ReadOnly receiveLock As New Object

        Public Event CommandTraced As CommandTracedEventHandler

        ''' <summary>
        ''' Opens the connection to the server, directly or through the proxy in ProxySettings.
        ''' The greeting is left for the caller to read.
        ''' </summary>
        Public Sub Connect(ByVal serverAddress As String, ByVal port As Integer)
            Try
                Disconnect()

                If Me._proxySettings Is Nothing OrElse Me._proxySettings.ProxyType = Proxy.ProxyType.None Then
                    Me.tcpClient = New TcpClient()
                    Me.tcpClient.SendTimeout = Me._sendTimeout
                    Me.tcpClient.ReceiveTimeout = Me._receiveTimeout
                    Me.tcpClient.Connect(Proxy.Proxy.ResolveAddress(serverAddress, port))
                Else
                    Dim proxyClient As Proxy.IProxyClient = Proxy.ProxyClientFactory.CreateProxyClient(Me._proxySettings)
                    proxyClient.SendTimeout = Me._sendTimeout
                    proxyClient.ReceiveTimeout = Me._receiveTimeout
                    Me.tcpClient = proxyClient.Connect(serverAddress, port, Me._proxySettings.UserName, Me._proxySettings.Password)
                End If

                Me.tcpClient.SendTimeout = Me._sendTimeout
                Me.tcpClient.ReceiveTimeout = Me._receiveTimeout
                Me.reader = New StreamReader(Me.tcpClient.GetStream(), encoding)

                OnCommandTraced(CommandTraceEntryType.CommandConnection, "Connected to " & serverAddress & ":" & port)
            Catch ex As Exception
                Dim errorMessage As String = "Failed to connect to " & serverAddress & ":" & port & " - " & ex.Message
                Ftp.Trace(errorMessage)
                Disconnect()
                Throw New FtpException(errorMessage, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Closes the connection; does nothing when it is not open.
        ''' </summary>
        Public Sub Disconnect()
            If Me.tcpClient Is Nothing Then Exit Sub
            Try
                Me.tcpClient.Close()
            Catch ex As Exception
                Ftp.Trace("Error disconnecting the command connection - " & ex.ToString())
            End Try
            Me.tcpClient = Nothing
            Me.reader = Nothing
            OnCommandTraced(CommandTraceEntryType.CommandConnection, "Disconnected")
        End Sub

        ''' <summary>
        ''' Prepares the data connection before a transfer command: PASV and a connection to the
        ''' server (Outbound), PORT and a listener (Inbound), or PASV with PORT when PASV is
        ''' refused (Auto). An inbound connection is accepted by the caller after the 1xx reply.
        ''' </summary>
        Public Sub OpenDataConnection(ByVal dataConnection As FtpDataConnection, ByVal type As DataConnectionType)
            Select Case type
                Case DataConnectionType.Outbound
                    Dim reply As Commands.FtpCommandReply = OpenPassiveDataConnection(dataConnection)
                    If reply IsNot Nothing Then
                        Dim errorMessage As String = "Failed to enter passive mode - " & reply.ToString()
                        Ftp.Trace(errorMessage)
                        Throw New FtpException(errorMessage, reply)
                    End If
                Case DataConnectionType.Inbound
                    OpenActiveDataConnection(dataConnection)
                Case Else
                    If OpenPassiveDataConnection(dataConnection) IsNot Nothing Then
                        OpenActiveDataConnection(dataConnection)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Returns Nothing when connected, or the reply with which the server refused PASV.
        ''' </summary>
        Private Function OpenPassiveDataConnection(ByVal dataConnection As FtpDataConnection) As Commands.FtpCommandReply
            Send(New Commands.PassiveCommand())
            Dim reply As Commands.FtpCommandReply = Receive()
            If Not reply.IsPositiveCompletionReply Then Return reply

            Dim hostPort As Match = Regex.Match(reply.Text, "\d+\s*,\s*\d+\s*,\s*\d+\s*,\s*\d+\s*,\s*\d+\s*,\s*\d+")
            If Not hostPort.Success Then
                Dim errorMessage As String = "Failed to read the passive mode address - " & reply.ToString()
                Ftp.Trace(errorMessage)
                Throw New FtpException(errorMessage, reply)
            End If
            Dim endPoint As IPEndPoint = Commands.FtpCommand.ParseHostPort(hostPort.Value)

            OnCommandTraced(CommandTraceEntryType.DataConnection, "Connecting to data port " & endPoint.ToString())
            dataConnection.Connect(endPoint, Me._proxySettings)
            Return Nothing
        End Function

        Private Sub OpenActiveDataConnection(ByVal dataConnection As FtpDataConnection)
            If Me.tcpClient Is Nothing Then
                Dim errorMessage As String = "Cannot open a data connection as not connected"
                Ftp.Trace(errorMessage)
                Throw New FtpException(errorMessage)
            End If

            ' The listener takes the local address of the command connection, which the server
            ' can reach; the port is chosen by the system.
            Dim localAddress As IPAddress = CType(Me.tcpClient.Client.LocalEndPoint, IPEndPoint).Address
            Dim endPoint As IPEndPoint = dataConnection.Listen(New IPEndPoint(localAddress, 0))
            OnCommandTraced(CommandTraceEntryType.DataConnection, "Listening on data port " & endPoint.ToString())

            Dim portCommand As New Commands.PortCommand()
            portCommand.HostPort = endPoint
            Send(portCommand)

            Dim reply As Commands.FtpCommandReply = Receive()
            If Not reply.IsPositiveCompletionReply Then
                dataConnection.Disconnect()
                Dim errorMessage As String = "Failed to set the data port - " & reply.ToString()
                Ftp.Trace(errorMessage)
                Throw New FtpException(errorMessage, reply)
            End If
        End Sub

        ''' <summary>
        ''' Reads one whole reply, single or multi-line.
        ''' </summary>
        Public Function Receive() As Commands.FtpCommandReply
            Dim reply As New Commands.FtpCommandReply(ReceiveReplyText())
            OnCommandTraced(CommandTraceEntryType.CommandReply, reply.ToTraceString().TrimEnd(ControlChars.Cr, ControlChars.Lf))
            Return reply
        End Function

        ''' <summary>
        ''' Reads one whole reply and returns its text, reply code included.
        ''' </summary>
        Public Function ReceiveCommandReplyString() As String
            Dim text As String = ReceiveReplyText()
            OnCommandTraced(CommandTraceEntryType.CommandReply, text)
            Return text
        End Function

        ''' <summary>
        ''' A reply is "ddd text", or "ddd-text" continued up to the line that starts "ddd ". The
        ''' lines are joined with CRLF; the final CRLF is dropped.
        ''' </summary>
        Private Function ReceiveReplyText() As String
            SyncLock Me.receiveLock
                Dim currentReader As StreamReader = Me.reader
                If currentReader Is Nothing Then
                    Dim errorMessage As String = "Cannot receive a reply as not connected"
                    Ftp.Trace(errorMessage)
                    Throw New FtpException(errorMessage)
                End If

                Try
                    Dim line As String = ReadReplyLine(currentReader)
                    Dim text As New StringBuilder(line)
                    If line.Length > 3 AndAlso line.Chars(3) = "-"c Then
                        Dim finalPrefix As String = line.Substring(0, 3) & " "
                        Do
                            line = ReadReplyLine(currentReader)
                            text.Append(vbCrLf).Append(line)
                        Loop Until line.StartsWith(finalPrefix)
                    End If
                    Return text.ToString()
                Catch ex As FtpException
                    Throw
                Catch ex As Exception
                    Dim errorMessage As String = "Failed to receive a reply - " & ex.Message
                    Ftp.Trace(errorMessage)
                    Throw New FtpException(errorMessage, ex)
                End Try
            End SyncLock
        End Function

        Private Shared Function ReadReplyLine(ByVal currentReader As StreamReader) As String
            Dim line As String = currentReader.ReadLine()
            If line Is Nothing Then
                Dim errorMessage As String = "The server closed the command connection"
                Ftp.Trace(errorMessage)
                Throw New FtpException(errorMessage)
            End If
            Return line
        End Function

        ''' <summary>
        ''' Sends a command; its text already ends with the line terminator.
        ''' </summary>
        Public Sub Send(ByVal command As Commands.FtpCommand)
            Write(command.ToString())
            OnCommandTraced(CommandTraceEntryType.Command, command.ToTraceString().TrimEnd(ControlChars.Cr, ControlChars.Lf))
        End Sub

        ''' <summary>
        ''' Sends a command given as text; arguments may be Nothing.
        ''' </summary>
        Public Sub Send(ByVal command As String, ByVal arguments As String)
            Dim line As String = command
            If arguments IsNot Nothing AndAlso arguments.Length > 0 Then line &= " " & arguments
            Write(line & vbCrLf)
            OnCommandTraced(CommandTraceEntryType.Command, line)
        End Sub

        Private Sub Write(ByVal text As String)
            SyncLock Me.sendLock
                Dim client As TcpClient = Me.tcpClient
                If client Is Nothing Then
                    Dim errorMessage As String = "Cannot send a command as not connected"
                    Ftp.Trace(errorMessage)
                    Throw New FtpException(errorMessage)
                End If
                Try
                    Dim bytes() As Byte = encoding.GetBytes(text)
                    Dim stream As NetworkStream = client.GetStream()
                    stream.Write(bytes, 0, bytes.Length)
                    stream.Flush()
                Catch ex As Exception
                    Dim errorMessage As String = "Failed to send a command - " & ex.Message
                    Ftp.Trace(errorMessage)
                    Throw New FtpException(errorMessage, ex)
                End Try
            End SyncLock
        End Sub

        Private Sub OnCommandTraced(ByVal entryType As CommandTraceEntryType, ByVal text As String)
            If Ftp.TraceEnabled Then Ftp.Trace(entryType.ToString() & ": " & text)

            If CommandTracedEvent IsNot Nothing Then
                Dim e As New CommandTracedEventArgs(entryType, text)
                If Me._synchronizingObject IsNot Nothing Then
                    Me._synchronizingObject.BeginInvoke(CommandTracedEvent, New Object() {Me, e})
                Else
                    RaiseEvent CommandTraced(Me, e)
                End If
            End If
        End Sub

        Public ReadOnly Property Connected() As Boolean
            Get
                Dim client As TcpClient = Me.tcpClient
                Return client IsNot Nothing AndAlso client.Connected
            End Get
        End Property

        Public Property ProxySettings() As Proxy.ProxySettings
            Get
                Return Me._proxySettings
            End Get
            Set(ByVal value As Proxy.ProxySettings)
                Me._proxySettings = value
            End Set
        End Property

        ''' <summary>
        ''' In milliseconds; a change reaches an open connection at once.
        ''' </summary>
        Public Property ReceiveTimeout() As Integer
            Get
                Return Me._receiveTimeout
            End Get
            Set(ByVal value As Integer)
                Me._receiveTimeout = value
                Dim client As TcpClient = Me.tcpClient
                If client IsNot Nothing Then client.ReceiveTimeout = value
            End Set
        End Property

        Public Property SendTimeout() As Integer
            Get
                Return Me._sendTimeout
            End Get
            Set(ByVal value As Integer)
                Me._sendTimeout = value
                Dim client As TcpClient = Me.tcpClient
                If client IsNot Nothing Then client.SendTimeout = value
            End Set
        End Property

        Public Property SynchronizingObject() As ISynchronizeInvoke
            Get
                Return Me._synchronizingObject
            End Get
            Set(ByVal value As ISynchronizeInvoke)
                Me._synchronizingObject = value
            End Set
        End Property

    End Class

End Namespace

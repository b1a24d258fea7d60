Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Starts and stops the loopback peer programs the tests talk to (FTP, mail, DNS, SQL), and runs
''' the tools that set them up.
''' </summary>
Friend Module Peers

    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Starts a program and waits until it accepts connections on the port of 127.0.0.1.
    ''' </summary>
    Public Function StartPeer(fileName As String, arguments As String, port As Integer) As Process
        Dim info As New ProcessStartInfo(fileName, arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Dim peer As Process = Process.Start(info)
        AddHandler peer.OutputDataReceived, Sub(s, e)
                                            End Sub
        AddHandler peer.ErrorDataReceived, Sub(s, e)
                                           End Sub
        peer.BeginOutputReadLine()
        peer.BeginErrorReadLine()
        WaitForPort(port, peer)
        Return peer
    End Function

    ''' <summary>
    ''' Waits up to 15 seconds until 127.0.0.1 accepts connections on the port; stops the peer
    ''' (if given) and throws when it does not, or when the peer exits first.
    ''' </summary>
    Public Sub WaitForPort(port As Integer, Optional peer As Process = Nothing)
        Dim deadline As Date = Date.Now.AddSeconds(15)
        Do
            Try
                Using probe As New TcpClient()
                    probe.Connect("127.0.0.1", port)
                End Using
                Return
            Catch ex As SocketException
                If (peer IsNot Nothing AndAlso peer.HasExited) OrElse Date.Now > deadline Then
                    StopPeer(peer)
                    Throw New InvalidOperationException("Nothing started on port " & port, ex)
                End If
                Thread.Sleep(100)
            End Try
        Loop
    End Sub

    ''' <summary>Runs a program to its end and gives its output; throws when it fails.</summary>
    Public Function Run(ByVal file As String, ByVal args As String) As String
        Return Run(New ProcessStartInfo(file, args))
    End Function

    Public Function Run(ByVal psi As ProcessStartInfo) As String
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            Dim err As Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync()
            Dim out As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(psi.FileName & " " & psi.Arguments & ": " & err.Result)
            Return out
        End Using
    End Function

    Public Sub StopPeer(peer As Process)
        If peer Is Nothing Then Exit Sub
        Try
            ' SIGTERM lets a peer that forks (danted) take its children down with it.
            If Not peer.HasExited Then
                Try
                    Process.Start("/bin/kill", "-TERM " & peer.Id).WaitForExit()
                Catch ex As ComponentModel.Win32Exception
                End Try
            End If
            If Not peer.WaitForExit(5000) Then peer.Kill()
            peer.WaitForExit(5000)
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Serves one connection on a loopback port with answer, while body runs as its client.
    ''' </summary>
    Public Sub ServeOnce(port As Integer, answer As Action(Of NetworkStream), body As Action)
        Dim server As New TcpListener(IPAddress.Loopback, port)
        server.Start()
        Dim t As New Thread(Sub()
                                Using conn As TcpClient = server.AcceptTcpClient()
                                    answer(conn.GetStream())
                                End Using
                            End Sub)
        t.Start()
        Try
            body()
        Finally
            t.Join(5000)
            server.Stop()
        End Try
    End Sub
End Module

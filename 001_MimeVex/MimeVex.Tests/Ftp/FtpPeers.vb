Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports MimeVex.Web.UI.Ftp

Namespace FtpTests

    ''' <summary>
    ''' Host, account and folders of the FTP tests' loopback peers (pyftpdlib, microsocks,
    ''' tinyproxy, danted), which Peers starts on free ports of 127.0.0.1 and stops again.
    ''' </summary>
    Friend Module FtpPeers

        Public Const Host As String = "127.0.0.1"
        Public Const UserName As String = "user"
        Public Const Password As String = "pass"

        Public Function NewTempDirectory() As String
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "mimevex-ftp-" & Guid.NewGuid().ToString("N"))
            IO.Directory.CreateDirectory(path)
            Return path
        End Function

    End Module

    ''' <summary>
    ''' One pyftpdlib server with a fresh root folder, shared by the tests of a class.
    ''' </summary>
    Public Class FtpServerFixture
        Implements IDisposable

        Public ReadOnly Root As String = NewTempDirectory()
        Public ReadOnly Port As Integer
        Private server As Process

        Public Sub New()
            Me.New(FreePort())
        End Sub

        Friend Sub New(port As Integer)
            Me.Port = port
            Start()
        End Sub

        Public Sub Start()
            server = StartPeer("/usr/bin/python3", _
                String.Format("-m pyftpdlib -i {0} -p {1} -w -d ""{2}"" -u {3} -P {4}", Host, Port, Root, UserName, Password), Port)
        End Sub

        Public Sub [Stop]()
            StopPeer(server)
            server = Nothing
        End Sub

        Public Function Connect() As FtpClient
            Dim client As New FtpClient()
            client.Connect(Host, Port, UserName, Password)
            Return client
        End Function

        Public Function RemotePath(name As String) As String
            Return IO.Path.Combine(Root, name)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
            Try
                IO.Directory.Delete(Root, True)
            Catch ex As IO.IOException
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' A one-connection server on 127.0.0.1 that answers each line it reads with the next canned
    ''' reply, for the paths no real server takes. Received lines are kept in order.
    ''' </summary>
    Public Class CannedFtpServer
        Implements IDisposable

        Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
        Private ReadOnly worker As Thread
        Public ReadOnly Received As New List(Of String)

        Public Sub New(greeting As String, ParamArray replies() As String)
            listener.Start()
            worker = New Thread(Sub() Serve(greeting, replies))
            worker.IsBackground = True
            worker.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Private Sub Serve(greeting As String, replies() As String)
            Try
                Using client As TcpClient = listener.AcceptTcpClient()
                    Dim stream As NetworkStream = client.GetStream()
                    Dim reader As New IO.StreamReader(stream, Encoding.ASCII)
                    Dim writer As New IO.StreamWriter(stream, New UTF8Encoding(False))
                    writer.NewLine = vbCrLf
                    writer.AutoFlush = True
                    writer.WriteLine(greeting)
                    For Each reply As String In replies
                        Dim line As String = reader.ReadLine()
                        If line Is Nothing Then Exit For
                        SyncLock Received
                            Received.Add(line)
                        End SyncLock
                        writer.WriteLine(reply)
                    Next
                    ' Read on until the client closes, so QUIT goes nowhere.
                    Do While reader.ReadLine() IsNot Nothing
                    Loop
                End Using
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Stop()
        End Sub

    End Class

End Namespace

Imports System.Diagnostics
Imports MimeVex.Common

''' <summary>
''' Runs GetBm through System.Data.SqlClient against the TDS stand-in (stubs/tds_standin.py),
''' which answers from a PostgreSQL started here on 127.0.0.1:15432.
''' </summary>
Public Class SQLPKFillTests
    Implements IDisposable

    Private Const PgPort As Integer = 15432
    Private Const TdsPort As Integer = 14330
    Private Const ConnectionString As String = "Data Source=127.0.0.1,14330;User ID=sa;Password=x;Encrypt=false;Pooling=false"
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "mimevex-pg-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly processes As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' The folder is created by the test's user, and initdb and postgres run as the postgres
        ' user, which must be able to write into it.
        Run("/bin/chmod", "777 " & folder)
        Dim bin As String = "/usr/lib/postgresql/15/bin/"
        ' trust authentication lets psql and the connector log in without a password.
        Run("/usr/sbin/runuser", "-u postgres -- " & bin & "initdb -A trust -U postgres -D " & folder & "/data")
        processes.Add(StartPeer("/usr/sbin/runuser", "-u postgres -- " & bin & "postgres -D " & folder & "/data -h 127.0.0.1 -p " & PgPort & " -k " & folder, PgPort))
        ' Two codes share the prefix AB; the highest number among them is 41.
        Run("/usr/bin/psql", "-h 127.0.0.1 -p " & PgPort & " -U postgres -c ""create table codes (code varchar(20)); insert into codes values ('AB0041'), ('AB0007'), ('CD0099');""")
        ' The script path is resolved from the test output folder, four levels up.
        Dim stub As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/tds_standin.py"))
        processes.Add(StartPeer("/usr/bin/python3", stub & " " & TdsPort & " ""host=127.0.0.1 port=" & PgPort & " user=postgres dbname=postgres""", TdsPort))
    End Sub

    <Fact>
    Public Sub NextCodeFollowsTheHighestWithThePrefix()
        ' The highest AB code is AB0041, so the next is 41 + 1 = 42, padded to 4 digits: AB0042.
        ' CD0099 is ignored. No code starts with XY, so numbering starts at 1: XY0001.
        Assert.Equal("AB0042", SQLPKFill.GetBm("code", "codes", "AB", 4, ConnectionString))
        Assert.Equal("XY0001", SQLPKFill.GetBm("code", "codes", "XY", 4, ConnectionString))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The stand-in first; then the server, which runs under runuser, by the pid it wrote.
        For i As Integer = processes.Count - 1 To 0 Step -1
            Try
                Dim pidFile As String = Path.Combine(folder, "data/postmaster.pid")
                ' processes(0) is runuser, not the server itself. SIGINT sent to the pid in
                ' postmaster.pid asks PostgreSQL for a fast shutdown.
                If i = 0 AndAlso File.Exists(pidFile) Then Run("/bin/kill", "-INT " & File.ReadAllLines(pidFile)(0))
                If i > 0 AndAlso Not processes(i).HasExited Then processes(i).Kill()
                ' Each process gets 10 seconds to exit before it is killed; errors are ignored so
                ' that later entries and the folder are still cleaned up.
                If Not processes(i).WaitForExit(10000) Then processes(i).Kill()
            Catch ex As Exception
            End Try
        Next
        Try
            Directory.Delete(folder, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

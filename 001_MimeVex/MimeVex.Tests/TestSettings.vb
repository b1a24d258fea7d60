Imports Xunit.Abstractions

' The tests share process-wide state (environment variables, fixed loopback ports): run them
' one class at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("MimeVex.Tests.FtpTestsFirst", "MimeVex.Tests")>

''' <summary>
''' Runs the FTP tests first. Under Mono, the first web control made in the test process swaps the
''' configuration system for the web one, which no longer reads the test assembly's .config file,
''' and the FTP trace test reads its switches from there.
''' </summary>
Public Class FtpTestsFirst
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal testCollections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return testCollections.OrderBy(Function(c) If(c.DisplayName.Contains(".FtpTests."), 0, 1)).ThenBy(Function(c) c.DisplayName).ToList()
    End Function
End Class

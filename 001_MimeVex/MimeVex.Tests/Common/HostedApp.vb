Imports System.Web.Hosting

''' <summary>
''' The base of the tests' in-process site hosts. Create starts a site with ApplicationHost and
''' keeps its application domain; Unload unloads it (a fixture's Dispose, before the site's folder
''' goes: a deleted web.config or bin/ makes ASP.NET unload the domain itself, later, on its own
''' thread). What is still running when the test domain unloads (the shared sites, listeners
''' given to AtEnd) is stopped first: Mono 6.8 can abort while the runner unloads the test domain
''' with other threads and hosted domains still running.
''' </summary>
Public Class HostedApp
    Inherits MarshalByRefObject

    Private Shared ReadOnly domains As New List(Of AppDomain)
    Private Shared ReadOnly stops As New List(Of Action)

    Public Shared Function Create(ByVal hostType As Type, ByVal dir As String) As Object
        Dim host As HostedApp = CType(ApplicationHost.CreateApplicationHost(hostType, "/", dir), HostedApp)
        SyncLock domains
            Watch()
            domains.Add(host.Domain())
        End SyncLock
        Return host
    End Function

    ''' <summary>Runs stop (say, closing a listener and joining its thread) before the hosts unload.</summary>
    Public Shared Sub AtEnd(ByVal [stop] As Action)
        SyncLock domains
            Watch()
            stops.Add([stop])
        End SyncLock
    End Sub

    Private Shared watching As Boolean

    Private Shared Sub Watch()
        If Not watching Then AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf StopAll
        watching = True
    End Sub

    Public Shared Sub Unload(ByVal host As HostedApp)
        Dim d As AppDomain = host.Domain()
        SyncLock domains
            domains.Remove(d)
        End SyncLock
        AppDomain.Unload(d)
    End Sub

    Private Shared Sub StopAll(ByVal sender As Object, ByVal e As EventArgs)
        SyncLock domains
            For Each s As Action In stops
                s()
            Next
            For Each d As AppDomain In domains
                Try
                    AppDomain.Unload(d)
                Catch ex As Exception
                End Try
            Next
            stops.Clear()
            domains.Clear()
        End SyncLock
    End Sub

    Public Function Domain() As AppDomain
        Return AppDomain.CurrentDomain
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

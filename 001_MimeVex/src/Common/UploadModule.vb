Imports System.Configuration
Imports System.IO
Imports System.Web
Imports MimeVex.Common.Configuration
Imports MimeVex.Common.Providers

Namespace Common
    ''' <summary>
    ''' Stores the files of each multipart/form-data POST through the provider configured in the
    ''' "uploadLocationProvider" section and hands them to the page as <see cref="UploadedFiles"/>.
    ''' Requests served by the upload dialog (Web.UploadHandler) are left to it.
    ''' </summary>
    Public Class UploadModule
        Implements IHttpModule

        ''' <summary>
        ''' OnPostAcquireRequestState reads this section through ConfigurationManager.GetSection and
        ''' casts it to UploadLocationProviderConfiguration.
        ''' </summary>
        Public Const SectionName As String = "uploadLocationProvider"
        ''' <summary>
        ''' The key into HttpContext.Items, so the list of files lives for the current request only.
        ''' </summary>
        Private Const ItemsKey As String = "MimeVex.Common.UploadModule.UploadedFiles"

        ''' <summary>
        ''' Shared by every request and module instance, keyed by configuration object; GetProvider
        ''' locks it for each lookup and insert.
        ''' </summary>
        Private Shared _providers As New Hashtable()

        Public Sub Init(ByVal application As HttpApplication) Implements IHttpModule.Init
            ' Session state (which a file name generator may use) is there from this event on.
            AddHandler application.PostAcquireRequestState, AddressOf OnPostAcquireRequestState
        End Sub

        Public Sub Dispose() Implements IHttpModule.Dispose
        End Sub

        ''' <summary>The files stored for the current request; empty when there were none.</summary>
        Public Shared ReadOnly Property UploadedFiles() As UploadedFile()
            Get
                ' Items holds a list only for requests that got past the early returns in
                ' OnPostAcquireRequestState.
                Dim files As List(Of UploadedFile) = CType(HttpContext.Current.Items(ItemsKey), List(Of UploadedFile))
                If files Is Nothing Then
                    Return New UploadedFile() {}
                End If
                ' The page receives an array copy, so changing it leaves the module's list
                ' unchanged.
                Return files.ToArray()
            End Get
        End Property

        Private Sub OnPostAcquireRequestState(ByVal sender As Object, ByVal e As EventArgs)
            Dim context As HttpContext = CType(sender, HttpApplication).Context
            Dim request As HttpRequest = context.Request

            ' Only multipart POSTs are handled; ContentType is tested for Nothing before
            ' StartsWith is called, and requests for the upload dialog's handler are left to it.
            If request.HttpMethod <> "POST" OrElse request.ContentType Is Nothing OrElse _
               Not request.ContentType.StartsWith("multipart/form-data", StringComparison.OrdinalIgnoreCase) OrElse _
               TypeOf context.Handler Is MimeVex.Web.UploadHandler Then
                Return
            End If

            Dim configuration As UploadLocationProviderConfiguration = CType(ConfigurationManager.GetSection(SectionName), UploadLocationProviderConfiguration)
            ' Without the section nothing is stored, and UploadedFiles returns an empty array.
            If configuration Is Nothing Then
                Return
            End If

            Dim files As New List(Of UploadedFile)()
            ' The list is registered before request.Files is read, so the oversize entry added
            ' below still reaches the page.
            context.Items(ItemsKey) = files

            Dim posted As HttpFileCollection
            Try
                ' Reading Files parses the request body, which is where an over-length request
                ' throws.
                posted = request.Files
            Catch ex As HttpException
                ' The body is larger than httpRuntime's maxRequestLength.
                Dim tooLarge As New UploadedFile(Nothing, Nothing)
                ' This marker entry has no field or client name; only its state and exception
                ' describe the failure.
                tooLarge.State = UploadState.ErrorMaxRequestLengthExceeded
                tooLarge.Exception = ex
                files.Add(tooLarge)
                Return
            End Try

            ' Any exception from building the provider is not caught here and leaves the event
            ' handler.
            Dim provider As IUploadLocationProvider = GetProvider(configuration)

            For i As Integer = 0 To posted.Count - 1
                Dim postedFile As HttpPostedFile = posted(i)
                ' A file input left empty still posts a part with no file name; such parts are
                ' skipped and not listed.
                If String.IsNullOrEmpty(postedFile.FileName) Then
                    Continue For
                End If

                ' AllKeys(i) is the name of the form field at the same position as the posted
                ' file.
                Dim file As New UploadedFile(posted.AllKeys(i), postedFile.FileName)
                ' The file is listed before storing starts, so a failed store still shows up with
                ' Error state.
                files.Add(file)
                Try
                    file.Location = provider.GetLocation(file)
                    Dim output As Stream = file.Location.GetOutputStream()
                    ' The content is copied in 8 KB chunks, so the whole file is never held in one
                    ' buffer.
                    Dim buffer(8191) As Byte
                    Dim read As Integer = postedFile.InputStream.Read(buffer, 0, buffer.Length)
                    Do While read > 0
                        output.Write(buffer, 0, read)
                        read = postedFile.InputStream.Read(buffer, 0, buffer.Length)
                    Loop
                    ' The stream is released before the state becomes Complete, and
                    ' UploadedFile.InputStream reads the content back only in that state.
                    file.Location.ReleaseOutputStream()
                    file.State = UploadState.Complete
                Catch ex As Exception
                    ' Location is Nothing when GetLocation itself threw; errors from CancelUpload
                    ' are swallowed, so the exception recorded is the first one.
                    If file.Location IsNot Nothing Then
                        Try
                            file.Location.CancelUpload()
                        Catch
                        End Try
                    End If
                    file.State = UploadState.Error
                    file.Exception = ex
                End Try
            Next
        End Sub

        ''' <summary>One provider for each configuration, built at the first upload it serves.</summary>
        Private Shared Function GetProvider(ByVal configuration As UploadLocationProviderConfiguration) As IUploadLocationProvider
            ' Lookup and creation share one lock, so two first uploads at the same moment build
            ' only one provider per configuration.
            SyncLock _providers
                ' Hashtable yields Nothing for a key it lacks, which sends the code to build the
                ' provider.
                Dim provider As IUploadLocationProvider = CType(_providers(configuration), IUploadLocationProvider)
                If provider Is Nothing Then
                    Select Case configuration.ProviderType
                        Case UploadLocationProviderType.File
                            provider = New FileUploadLocationProvider(configuration)
                        Case UploadLocationProviderType.Custom
                            ' The custom type is resolved with throwOnError True and must have a
                            ' constructor that takes the configuration.
                            provider = CType(Activator.CreateInstance(Type.GetType(configuration.CustomProviderType, True), configuration), IUploadLocationProvider)
                        Case Else
                            Throw New ConfigurationErrorsException("The upload location provider type " & configuration.ProviderType.ToString() & " has no provider.")
                    End Select
                    _providers(configuration) = provider
                End If
                Return provider
            End SyncLock
        End Function
    End Class
End Namespace

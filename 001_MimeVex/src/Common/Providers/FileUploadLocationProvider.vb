' Turns an uploaded file into a physical destination path using settings read once in the
' constructor. The constructor resolves the upload folder, the existing-file policy, the naming
' method and an optional handler type, and each GetLocation call reuses them: it picks a base
' name, roots it under the folder unless already rooted, applies the existing-file policy and
' wraps the final path in a FileUploadLocation. A relative folder is mapped through the current
' HTTP request, so such a provider can only be built while a request is in progress.
Imports System.Configuration.Provider
Imports System.IO
Imports System.Web
Imports MimeVex.Common.Configuration

Namespace Common.Providers
    Public Class FileUploadLocationProvider
        Inherits UploadLocationProviderBase

        Public Enum FileNameMethod As Integer
            Client = 0
            Guid = 1
            Custom = 2
        End Enum

        Public Enum ExistingAction As Integer
            Overwrite = 0
            Exception = 1
            Rename = 2
        End Enum

        Private _customFileNameHandler As Type
        Private _existingAction As ExistingAction
        Private _fileNameMethod As FileNameMethod
        Private _location As String

        Public Sub New(ByVal configuration As UploadLocationProviderConfiguration)
            MyBase.New(configuration)

            ' location
            _location = Me.Configuration.CustomSettings("location")

            ' throw exception if location attribute not specified
            If _location Is Nothing Then
                ' The location setting is required; without it the provider cannot be built.
                Throw New ApplicationException()
            End If

            ' convert location to physical path if not already
            If (Not Path.IsPathRooted(_location)) Then
                ' Virtual or relative paths such as "~/uploads" become physical paths here, which
                ' needs HttpContext.Current to be available.
                _location = HttpContext.Current.Server.MapPath(_location)
            End If

            ' existing action
            Dim existingAction_ As String = Me.Configuration.CustomSettings("existingAction")

            ' default if existingAction attribute not specified
            If existingAction_ Is Nothing OrElse existingAction_.Length = 0 Then
                _existingAction = ExistingAction.Exception
            Else
                ' Parsing ignores case, so "rename" and "Rename" both work; a name that matches no
                ' member makes Enum.Parse throw and construction fail.
                _existingAction = CType([Enum].Parse(GetType(ExistingAction), existingAction_, True), ExistingAction)
            End If

            ' filename method
            Dim fileNameMethod_ As String = Me.Configuration.CustomSettings("fileNameMethod")

            ' default if fileNameMethod attribute not specified
            If fileNameMethod_ Is Nothing OrElse fileNameMethod_.Length = 0 Then
                ' Without a setting, the name the browser sent is used.
                _fileNameMethod = FileNameMethod.Client
            Else
                _fileNameMethod = CType([Enum].Parse(GetType(FileNameMethod), fileNameMethod_, True), FileNameMethod)
            End If

            ' custom file name handler
            Dim customFileNameHandler As String = Me.Configuration.CustomSettings("customFileNameHandler")
            ' The handler type is resolved once here and then reused on every Custom call.
            _customFileNameHandler = GetTypeFromReference(customFileNameHandler)
        End Sub

        Public Overrides Function GetLocation(ByVal file As UploadedFile) As IUploadLocation
            ' get basic filename
            Dim basicFilename As String = Nothing

            Select Case _fileNameMethod
                Case FileNameMethod.Client
                    ' keep only the file name part of what the browser sent
                    basicFilename = Path.GetFileName(file.ClientName)
                Case FileNameMethod.Guid
                    Dim fileGuid As System.Guid = System.Guid.NewGuid()
                    ' The "n" format gives 32 hex digits with no hyphens and no extension, so
                    ' saved files carry no extension.
                    basicFilename = fileGuid.ToString("n")
                ' A fresh handler instance is created by reflection with no arguments on every
                ' call, so the handler type needs a public parameterless constructor.
                Case FileNameMethod.Custom
                    ' get instance of custom file name handler and call GenerateFileName method
                    Dim customFileNameGenerator As ICustomFileNameGenerator = CType( _
                        _customFileNameHandler.InvokeMember(Nothing, System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing), ICustomFileNameGenerator)
                    basicFilename = customFileNameGenerator.GenerateFileName(file)
            End Select

            ' convert basic filename to physical path if not already
            If (Not Path.IsPathRooted(basicFilename)) Then
                ' A rooted path returned by a custom handler is used as is and may lie outside the
                ' configured folder.
                basicFilename = Path.Combine(_location, basicFilename)
            End If

            ' check for existing file
            If System.IO.File.Exists(basicFilename) Then
                ' implement existing action
                Select Case _existingAction
                    ' The old file is deleted already at lookup time, before anything is written
                    ' to the returned location.
                    Case ExistingAction.Overwrite
                        ' overwrite existing file by deleting before returning
                        System.IO.File.Delete(basicFilename)
                    Case ExistingAction.Exception
                        ' throw exception
                        Throw New IOException("File already exists.")
                    Case ExistingAction.Rename
                        ' rename
                        Dim filename As String = Path.GetFileName(basicFilename)
                        ' The first dot splits the name, so "report.tar.gz" keeps ".tar.gz" as its
                        ' extension and becomes "report[1].tar.gz".
                        Dim index As Integer = filename.IndexOf("."c)

                        Dim filenameNoExtension As String
                        Dim filenameExtension As String

                        ' With no dot the full path is the stem, so "readme" becomes "readme[1]".
                        If index = -1 Then
                            filenameNoExtension = basicFilename
                            filenameExtension = String.Empty
                        Else
                            filenameNoExtension = Path.Combine(Path.GetDirectoryName(basicFilename), filename.Substring(0, index))
                            filenameExtension = filename.Substring(index)
                        End If

                        ' Numbers count up from 1 until a free name is found, so with "a[1].txt"
                        ' taken as well the result is "a[2].txt".
                        Dim i As Integer = 0
                        Do
                            i += 1
                            basicFilename = filenameNoExtension & "[" & i.ToString & "]" & filenameExtension
                        Loop While System.IO.File.Exists(basicFilename)
                End Select
            End If

            Return New FileUploadLocation(basicFilename)
        End Function
    End Class
End Namespace

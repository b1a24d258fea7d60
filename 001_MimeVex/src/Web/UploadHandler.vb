Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Diagnostics
Imports System.Resources
Imports System.Threading
Imports System.Reflection
Imports System.Collections
Imports System.Web.SessionState
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Configuration

Namespace Web
Public Class UploadHandler
    Implements IHttpHandler
    Implements IRequiresSessionState
    Implements IReadOnlySessionState

    ''' <summary>
    ''' Holds only the last segment of the request path, such as "Dialog.ashx" for
    ''' "/app/Dialog.ashx". Every generated link, form action and redirect script uses this relative
    ''' name, so the dialog keeps posting back to this same handler whatever folder it is mounted
    ''' in.
    ''' </summary>
    Private _formName As String
    ''' <summary>
    ''' Assigned first thing in ProcessRequest. Every other method reads the request and writes the
    ''' response through this field, so none of them may run before ProcessRequest has set it.
    ''' </summary>
    Private _context As HttpContext
    ''' <summary>
    ''' Maps a lower-case file extension to a pipe-separated list of accepted content types.
    ''' RegisterMimeTypes empties and refills it, and RenderMainWindow reads it to check uploaded
    ''' files.
    ''' </summary>
    Private _mime As Hashtable
    ''' <summary>
    ''' These permission flags start as False. Only the dialog values read in LoadSettings set them.
    ''' When settings come only from web.config, uploading, renaming and deleting stay off, and so
    ''' do their toolbar buttons.
    ''' </summary>
    Private _allowUpload As Boolean
    Private _allowRename As Boolean
    Private _allowDelete As Boolean
    Private _currentCulture As CultureInfo
    ''' <summary>
    ''' Shared by all handler instances and requests. GetTranslation creates it on first use.
    ''' Methods that call _translator.GetString directly depend on LoadSettings having called
    ''' GetTranslation earlier in the same request.
    ''' </summary>
    Private Shared _translator As ResourceManager
    ''' <summary>
    ''' LoadSettings builds this instruction text for the upload tab. It holds the allowed file
    ''' types and, when any size limit is set, the size rules, and always ends with a period.
    ''' </summary>
    Private _uploadMsg As String
    Private _fileTypesText As String = String.Empty
    Private _msgWrongSize As String
    ''' <summary>
    ''' The upload directory as configured, before Server.MapPath runs. Browse links and
    ''' selected-file paths are built from it. It is Nothing when mapping failed in LoadSettings.
    ''' </summary>
    Private _virtualDirectory As String
    Private _allowCreateDirectory As Boolean
    Private _allowEdit As Boolean
    ''' <summary>
    ''' In demo mode the handler skips renames, deletes, folder creation and image saves. Uploads
    ''' are still written to disk, but each one is deleted again after it is checked. The dialog
    ''' still shows success.
    ''' </summary>
    Private _demoMode As Boolean

    ''' <summary>
    ''' When True, RenderMainWindow emits a call that switches the dialog to the upload tab at once.
    ''' LoadSettings writes False back into the stored dialog values, so this happens only on the
    ''' first load.
    ''' </summary>
    Private _showUploadFirst As Boolean

    ''' <summary>
    ''' Overwrites the target only when the key exists in appSettings. Because of that, a missing
    ''' key keeps the field's initializer default, for example "jpg,gif,png" for the file types.
    ''' </summary>
    Private Sub FillWithStringFromConfig(ByRef stringToFill As String, ByVal appsettingsKey As String)
        If (ConfigurationManager.AppSettings(appsettingsKey) IsNot Nothing) Then
            stringToFill = CStr(ConfigurationManager.AppSettings(appsettingsKey))
        End If
    End Sub

    ''' <summary>
    ''' Alert boxes show plain text. This strips bold tags and turns a few HTML character entities
    ''' into literal characters, so that messages built from _fileTypesText and translations read
    ''' cleanly inside a JavaScript alert.
    ''' </summary>
    Private Function FormatMessage(ByVal msg As String) As String
        Dim ReturnMsg As New StringBuilder(msg)
        ReturnMsg.Replace("<b>", "")
        ReturnMsg.Replace("</b>", "")
        ReturnMsg.Replace("&auml;", "ä")
        ReturnMsg.Replace("&Auml;", "Ä")
        ReturnMsg.Replace("&uuml;", "ü")
        ReturnMsg.Replace("&Uuml;", "Ü")
        ReturnMsg.Replace("&ouml;", "ö")
        ReturnMsg.Replace("&Ouml;", "Ö")
        ReturnMsg.Replace("&szlig", "ß")

        Return ReturnMsg.ToString()
    End Function

    ''' <summary>
    ''' Maps a virtual path, such as "/up/a.jpg", to the physical file. RenderPreviewWindow uses it
    ''' to read the file size.
    ''' </summary>
    Private Function GetFileInfo(ByVal path As String) As FileInfo
        Return New FileInfo(_context.Server.MapPath(path))
    End Function

    Private Function IsInsideUploadDirectory(ByVal physicalPath As String) As Boolean
        Dim baseDir As String = If(String.IsNullOrEmpty(_uploadDirectory), _context.Request.PhysicalApplicationPath, _uploadDirectory)
        baseDir = Path.GetFullPath(baseDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Dim target As String = Path.GetFullPath(physicalPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Return target.Equals(baseDir, StringComparison.OrdinalIgnoreCase) OrElse target.StartsWith(baseDir + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Any failure to open or decode the image, such as a missing file or a non-image, returns -1
    ''' for both sides. Callers test for values above -1 before they use the dimensions.
    ''' </summary>
    Private Sub GetBitmapDimensions(ByVal path As String, ByRef width As Integer, ByRef height As Integer)
        Try
            Using img As New Bitmap(_context.Server.MapPath(path))
                width = img.Width
                height = img.Height
            End Using
        Catch
            width = -1
            height = -1
        End Try
    End Sub

    ''' <summary>
    ''' Resolves a display string for the current culture. The resource manager is created once and
    ''' shared. The culture is checked again whenever the thread culture changes. A missing entry
    ''' falls back to the default culture, so a lookup returns Nothing only when both cultures lack
    ''' the key.
    ''' </summary>
    Private Function GetTranslation(ByVal word As String) As String

        Dim ca As Assembly
        If (_translator Is Nothing) Then
            ca = GetType(UploadHandler).Assembly
            _translator = New ResourceManager("MimeVex.Web.UI.Resource.ManageImage.Strings", ca)
        End If

        ' Runs on the first call and whenever the thread culture differs from the cached one. The
        ' chosen culture is then pushed onto the thread, so later date and number formatting in
        ' this request match the dialog language.
        If (_currentCulture Is Nothing OrElse Thread.CurrentThread.CurrentCulture.Name <> _currentCulture.Name) Then
            '' The tread is either being run the first time or the language sweched during runtime
            '' Test the culture
            Try
                ' With no key from the dialog values, cookie or browser, the default "en-US" is
                ' used. CreateSpecificCulture turns a neutral key such as "de" into a specific
                ' culture such as "de-DE".
                _currentCulture = CultureInfo.CreateSpecificCulture(If(_currentCultureKey, _defaultCultureKey))
                ' A probe lookup of a known key. If the resource set for this culture cannot be
                ' loaded, the exception is raised here rather than later in the middle of
                ' rendering.
                _translator.GetString("Blur", _currentCulture)
                ' no exception thrown -> set the thread
                Thread.CurrentThread.CurrentCulture = _currentCulture
                Thread.CurrentThread.CurrentUICulture = _currentCulture
            Catch e As Exception When TypeOf e Is MissingManifestResourceException OrElse TypeOf e Is CultureNotFoundException
                ' An unknown culture name or missing resources only trace the problem. The handler
                ' then carries on in the default culture, so a bad language cookie never breaks
                ' the page.
                Trace.Write(_currentCultureKey + ": " + e.ToString())
                ' exception thrown -> set default culture
                _currentCulture = CultureInfo.CreateSpecificCulture(_defaultCultureKey)
                Thread.CurrentThread.CurrentCulture = _currentCulture
                Thread.CurrentThread.CurrentUICulture = _currentCulture
            End Try
        End If

        Dim ReturnWord As String = _translator.GetString(word, _currentCulture)

        ' GetString returns Nothing for a key that is missing from the resolved culture. The
        ' lookup is repeated against the default culture so that some text still appears.
        If (ReturnWord Is Nothing) Then
            System.Diagnostics.Trace.Write(_currentCultureKey + ": Missing translation of """ + word + """.")
            ReturnWord = _translator.GetString(word, CultureInfo.CreateSpecificCulture(_defaultCultureKey))
        End If

        Return ReturnWord

    End Function

    ''' <summary>
    ''' Triggered by the "rename" query value, a virtual path, together with "newname". A directory
    ''' is rebuilt under the new name inside the same parent. A file is moved within its own folder.
    ''' In both cases a script is written that either reloads the dialog or shows an alert.
    ''' </summary>
    Private Sub RenameFileOrDirectory()
        If (_allowRename = False) Then
            Return
        End If

        Dim NewName As String = _context.Request.QueryString("newname")

        Dim DeletePath As String = _context.Request.QueryString("rename")
        Dim SelectFile As String = _context.Request.QueryString("rename")

        ' Keeps only the folder part, trailing slash included: "/up/sub/a.jpg" gives "/up/sub/",
        ' and a name with no slash gives "". NewName is appended later, so the reloaded dialog
        ' selects the renamed file.
        SelectFile = If(SelectFile.IndexOf("/") = -1, "", SelectFile.Substring(0, SelectFile.LastIndexOf("/") + 1))

        DeletePath = _context.Server.MapPath(DeletePath)

        If (Not IsInsideUploadDirectory(DeletePath)) Then
            Return
        End If

        If (Directory.Exists(DeletePath)) Then
            ' next we try to move the files to the supersede them
            '
            Try

                If (_demoMode = False) Then
                    Dim NewPath As String 
                    ' The new directory is a sibling of the old one. The same boundary check
                    ' applied to the source is applied to the target, because NewName comes
                    ' straight from the query string.
                    NewPath = Path.Combine(New DirectoryInfo(DeletePath).Parent.FullName, NewName)
                    If (Not IsInsideUploadDirectory(NewPath)) Then
                        Throw New UnauthorizedAccessException()
                    End If
                    Directory.CreateDirectory(NewPath)

                    ' A directory rename copies each top-level file and deletes the original, then
                    ' moves each subdirectory across. Directory.Delete succeeds only once the old
                    ' folder is empty. An exception part way through goes to the catch, and
                    ' whatever was already moved stays in the new folder.
                    For Each fileItem As FileInfo In New DirectoryInfo(DeletePath).GetFiles()
                        fileItem.CopyTo(Path.Combine(NewPath, fileItem.Name))
                        File.Delete(fileItem.FullName)
                    Next

                    For Each dir As DirectoryInfo In New DirectoryInfo(DeletePath).GetDirectories()
                        dir.MoveTo(Path.Combine(NewPath, dir.Name))
                    Next

                    Directory.Delete(DeletePath)
                End If

                _context.Response.Write("<script language=""javascript"">" + VbLf)
                ' After a directory rename the selected file is cleared. The selected folder from
                ' the query is kept, so the dialog reopens on the folder the user was browsing.
                _context.Response.Write("document.location = '" + _formName + "?Id=" + _context.Request.QueryString("Id") + "&selectedfile=" + "&selectedfolder=" + _context.Request.QueryString("selectedfolder") + "'")
                _context.Response.Write("</script>" + VbLf)
            Catch e As Exception
                Trace.Write(e.ToString())
                _context.Response.Write("<script language=""javascript"">" + VbLf)
                ' The %1 marker becomes a quoted placeholder, and the placeholder then becomes the
                ' JavaScript-encoded original path. The exception text is added only when
                ' _showExceptions is set, with line breaks removed so that the alert string stays
                ' on one JavaScript line.
                _context.Response.Write("alert('" + _translator.GetString("The file or directory %1 could not be renamed.").ToString().Replace("'", "\'").Replace("%1", """<%=File%>""").Replace("<%=File%>", HttpUtility.JavaScriptStringEncode(_context.Request.QueryString("rename"))) + If(_showExceptions, "\n\n" + HttpUtility.JavaScriptStringEncode(e.ToString().Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, "")), "") + "');" + VbLf)
                _context.Response.Write("</script>" + VbLf)
            End Try

            Return
        Else
            SelectFile += NewName

            Try
                If (_demoMode = False) Then
                    ' NewPath stays in the file's own folder. File.Move throws if a file with the
                    ' new name already exists, and the catch below reports that as a failed
                    ' rename.
                    Dim NewPath As String = Path.Combine(New FileInfo(DeletePath).Directory.FullName, NewName)
                    If (Not IsInsideUploadDirectory(NewPath)) Then
                        Throw New UnauthorizedAccessException()
                    End If
                    File.Move(DeletePath, NewPath)
                End If

                _context.Response.Write("<script language=""javascript"">" + VbLf)
                ' The rebuilt SelectFile, old folder plus new name, is passed as selectedfile so
                ' that the renamed file is selected after the reload.
                _context.Response.Write("document.location = '" + _formName + "?Id=" + _context.Request.QueryString("Id") + "&selectedfile=" + HttpUtility.JavaScriptStringEncode(SelectFile) + "'")
                _context.Response.Write("</script>" + VbLf)
            Catch e As Exception
                Trace.Write(e.ToString())
                _context.Response.Write("<script language=""javascript"">" + VbLf)
                _context.Response.Write("alert('" + GetTranslation("The file or directory %1 could not be renamed.").ToString().Replace("'", "\'").Replace("%1", """<%=File%>""").Replace("<%=File%>", HttpUtility.JavaScriptStringEncode(_context.Request.QueryString("rename"))) + If(_showExceptions, "\n\n" + HttpUtility.JavaScriptStringEncode(e.ToString().Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, "")), "") + "');" + VbLf)
                _context.Response.Write("</script>" + VbLf)
            End Try

            Return
        End If
    End Sub

    ''' <summary>
    ''' Triggered by the "delete" query value. Both branches map the path the same way. Directories
    ''' are left alone: an existing directory returns early, so only files are ever deleted. Demo
    ''' mode skips the delete but reports nothing.
    ''' </summary>
    Private Sub DeleteFileOrDirectory()
        If (_allowDelete = False) Then
            Return
        End If

        Dim DeletePath As String = _context.Request.QueryString("delete")

        If (Not _useRelativePaths) Then
            DeletePath = _context.Server.MapPath(DeletePath)
        Else
            DeletePath = _context.Server.MapPath(DeletePath)
        End If

        If (Not IsInsideUploadDirectory(DeletePath)) Then
            Return
        End If

        If (Directory.Exists(DeletePath)) Then
            Return
        End If

        Try
            If (Not _demoMode) Then
                File.Delete(DeletePath)
            End If
        Catch e As Exception
            Trace.Write(e.ToString())
            _context.Response.Write("<script language=""javascript"">" + VbLf)
            _context.Response.Write("alert('" + GetTranslation("The file or directory %1 could not be deleted.").ToString().Replace("'", "\'").Replace("%1", """<%=File%>""").Replace("<%=File%>", HttpUtility.JavaScriptStringEncode(_context.Request.QueryString("delete"))) + If(_showExceptions, "\n\n" + HttpUtility.JavaScriptStringEncode(e.ToString().Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, "")), "") + "');" + VbLf)
            _context.Response.Write("</script>" + VbLf)
        End Try
    End Sub

    Private Sub CreateDirectroy()
        If (_allowCreateDirectory = False) Then
            Return
        End If

        Dim MainFolder As String = _uploadDirectory
        Dim NewFolder As String = _context.Request.QueryString("createfolder").ToString().Replace("/"c, Path.DirectorySeparatorChar)

        Try
            NewFolder = (MainFolder + NewFolder).Replace(Path.DirectorySeparatorChar + Path.DirectorySeparatorChar, Path.DirectorySeparatorChar)
            If (Not IsInsideUploadDirectory(NewFolder)) Then
                Throw New UnauthorizedAccessException()
            End If
            If (Not _demoMode) Then
                Directory.CreateDirectory(NewFolder)
            End If
        Catch e As Exception
            Trace.Write(e.ToString())
            _context.Response.Write("<script language=""javascript"">" + VbLf)
            ' Unlike the other alerts, this message has no single quotes escaped before it goes
            ' into the script. The folder name itself is JavaScript-encoded.
            _context.Response.Write("alert('" + _translator.GetString("The directory %1 could not be created.").ToString().Replace("%1", """<%=Folder%>""").Replace("<%=Folder%>", HttpUtility.JavaScriptStringEncode(_context.Request.QueryString("createfolder"))) + If(_showExceptions, "\n\n" + HttpUtility.JavaScriptStringEncode(e.ToString().Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, "")), "") + "');" + VbLf)
            _context.Response.Write("</script>" + VbLf)
        End Try

        Return
    End Sub

#Region "Start Methods"

    ''' <summary>
    ''' This is the only entry point. Embedded icon requests are served without loading settings.
    ''' Every other request loads settings, runs any delete, rename and create action named in the
    ''' query, and then renders the window chosen by "mode". The response is always ended here.
    ''' </summary>
    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        _context = context

        ' The "getfile" requests serve icons from embedded resources and skip LoadSettings
        ' altogether. This keeps the many small image requests of every page cheap.
        If (context.Request.QueryString("getfile") IsNot Nothing) Then
            ServeImageFromeResource()
        Else
            LoadSettings()

            Dim Id As String = context.Request.QueryString("Id")
            ' The dialog settings can come from four places: Session or Application under
            ' "UpldDlg" plus Id, web.config, or the Cache under the session id plus Id. Any one of
            ' them is enough to render the dialog.
            Dim noSessionValues As Boolean = context.Session("UpldDlg" + Id) Is Nothing
            Dim noApplicationValues As Boolean = context.Application("UpldDlg" + Id) Is Nothing
            Dim noConfigValues As Boolean = ConfigurationManager.AppSettings("UploadDirectory") Is Nothing
            Dim noCacheValues As Boolean = context.Cache(context.Session.SessionID + Id) Is Nothing

            ' With no settings anywhere, the page was opened directly or the session expired. A
            ' small error page is written and the window is resized to fit it.
            If (noSessionValues AndAlso noApplicationValues AndAlso noConfigValues AndAlso noCacheValues) Then
                WriteHtmlHead(GetTranslation("Error"))
                _context.Response.Write("<body dir=""" + _translator.GetString("dir") + """ >" + vbLf)
                _context.Response.Write("<script>" + vbLf)
                _context.Response.Write("window.resizeTo(450,150);" + vbLf)
                _context.Response.Write("</script>" + vbLf)
                _context.Response.Write("<table border=""0"" width=""100%"" height=""100%"">" + vbLf + "<tr>" + vbLf + "<td width=""10%"" align=""right"">")
                _context.Response.Write("<img src=""" + _context.Request.Path + "?getfile=critical.gif"" border=0></td>")
                _context.Response.Write("<td>" + GetTranslation("You tried to request this page direct or your session has expired!") + "</td>")
                _context.Response.Write("</tr><tr><td colspan=""2"" align=""center"" valign=""top""><input type=""button"" value=""" + _translator.GetString("Close") + """ onClick=""window.close();"" /></td>")
                _context.Response.Write("</tr>" + vbLf + "</table>" + vbLf)
                WriteHtmlFoot()
            Else
                ' Actions run before rendering and in a fixed order: delete, rename, create
                ' folder. Each one may write an alert or redirect script ahead of the page. The
                ' toolbar links point the files frame at mode=browse, so the refreshed listing
                ' already reflects the change.
                If (_context.Request.QueryString("delete") IsNot Nothing) Then
                    DeleteFileOrDirectory()
                End If

                If (_context.Request.QueryString("rename") IsNot Nothing) Then
                    RenameFileOrDirectory()
                End If

                If (_context.Request.QueryString("createfolder") IsNot Nothing) Then
                    CreateDirectroy()
                End If

                ' Any missing or unknown mode falls through to the main dialog, which also handles
                ' posted uploads.
                Select Case _context.Request.QueryString("mode")
                    Case "edit"
                        RenderEditorWindow()
                    Case "editpreview"
                        RenderEditorImageWindow()
                    Case "browse"
                        RenderBrowseWindow()
                    Case "preview"
                        RenderPreviewWindow()
                    Case "previewimage"
                        RenderPreviewImageWindow()
                    Case "loading"
                        WriteHtmlHead()
                        Dim loadingText As String = GetTranslation("Loading ...")
                        _context.Response.Write("<br/><br/><br/><div align=""center"">" + loadingText + "</div>" + vbLf)
                        WriteHtmlFoot()
                    Case Else
                        RenderMainWindow()
                End Select
            End If
        End If

        ' Ending the response here stops further pipeline processing, so nothing else in the
        ' application appends output to the generated HTML.
        _context.Response.End()
    End Sub

    ''' <summary>
    ''' Returning False gives every request a fresh instance, so per-request fields such as _context
    ''' and the permission flags are never shared. Only _translator is shared, being Shared.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' fitSize in the generated script resizes the popup to these dimensions whenever it is more
    ''' than 100 pixels smaller in either direction.
    ''' </summary>
    Private _windowWidth As Integer = 680
    Private _windowHeight As Integer = 450
    Private _uploadDirectory As String = String.Empty
    Private _fileTypes As String = "jpg,gif,png"
    ''' <summary>
    ''' A value of -1 means no limit in every size check. A dialog value that is present but does
    ''' not parse as a number sets the field to 0 instead, because TryParse writes 0 when it fails.
    ''' </summary>
    Private _minWidth As Integer = -1
    Private _minHeight As Integer = -1
    Private _maxWidth As Integer = -1
    Private _maxHeight As Integer = -1
    Private _maxBytes As Integer = -1
    ''' <summary>
    ''' Kept in step with _fileTypes. Both the upload check and the directory listing use this split
    ''' array, not the comma string.
    ''' </summary>
    Private _fileTypesArray() As String = New String() {"jpg", "gif", "png"}
    Private _defaultCultureKey As String = "en-US"
    Private _currentCultureKey As String
    Private _backgroundColor As String = "#E0DFE3"
    Private _controlToFill As String = String.Empty
    Private _returnFunction As String = String.Empty
    Private _highColor As String = "#000099"
    Private _fontName As String = "Verdana, Helvetica, Sans"
    Private _fontSize As String = "11px"
    Private _showExceptions As Boolean
    ''' <summary>
    ''' When set, the paths written into the file input and returned to the opener are made relative
    ''' to the application root by AbsolutPath, and use forward slashes.
    ''' </summary>
    Private _useRelativePaths As Boolean
    Private _tempExtension As String = ".tmp"
    ''' <summary>
    ''' When True, RenderBrowseWindow uses the "dir" query value as the listing directory directly,
    ''' without combining it with the mapped upload directory or checking its bounds.
    ''' </summary>
    Private _useDatasource As Boolean


#End Region

    ''' <summary>
    ''' Settings are taken from the first source that has them: Session, then Application, then
    ''' Cache, and otherwise web.config. The culture is chosen next. The user-facing type and size
    ''' messages are built after that, and last of all the upload directory is mapped to a physical
    ''' path.
    ''' </summary>
    Private Sub LoadSettings()
        ' Note all of the following could be done in the Demo.aspx using the ManageImage class instance.
        ' In fact there is no need to use web.config settings, but nice if you don't have to use datasource.
        '
        _formName = _context.Request.Path.Substring(_context.Request.Path.LastIndexOf("/") + 1)

        Dim Id As String = _context.Request.QueryString("Id")

        If (_context.Session("UpldDlg" + Id) IsNot Nothing OrElse _context.Application("UpldDlg" + Id) IsNot Nothing OrElse _context.Cache(_context.Session.SessionID + Id) IsNot Nothing) Then

            Dim DlgValues As Hashtable

            If (_context.Session("UpldDlg" + Id) IsNot Nothing) Then
                DlgValues = CType(_context.Session("UpldDlg" + Id), Hashtable)
            ElseIf (_context.Application("UpldDlg" + Id) IsNot Nothing) Then
                DlgValues = CType(_context.Application("UpldDlg" + Id), Hashtable)
            Else
                DlgValues = CType(_context.Cache(_context.Session.SessionID + Id), Hashtable)
            End If

            ' All values in this table are read as strings. DirectCast fails on a non-string
            ' entry, so whatever stores the dialog values must store text, such as "True" or
            ' "200".
            _uploadDirectory = DirectCast(DlgValues("UploadDirectory"), String)

            Integer.TryParse(DirectCast(DlgValues("MinWidth"), String), _minWidth)
            Integer.TryParse(DirectCast(DlgValues("MinHeight"), String), _minHeight)
            Integer.TryParse(DirectCast(DlgValues("MaxWidth"), String), _maxWidth)
            Integer.TryParse(DirectCast(DlgValues("MaxHeight"), String), _maxHeight)
            Integer.TryParse(DirectCast(DlgValues("MaxBytes"), String), _maxBytes)

            _fileTypes = DirectCast(DlgValues("FileTypes"), String)
            ' The split does not trim entries, so "jpg, gif" yields " gif". That entry then fails
            ' the extension match in RenderMainWindow.
            _fileTypesArray = _fileTypes.Split(","c)

            Boolean.TryParse(DirectCast(DlgValues("ShowExceptions"), String), _showExceptions)
            Boolean.TryParse(DirectCast(DlgValues("ShowUploadFirst"), String), _showUploadFirst)
            ' Written back into the same table, so a later request that reads this table sees
            ' False and does not force the upload tab again.
            DlgValues("ShowUploadFirst") = False.ToString()
            Boolean.TryParse(DirectCast(DlgValues("AllowUpload"), String), _allowUpload)
            Boolean.TryParse(DirectCast(DlgValues("AllowDelete"), String), _allowDelete)
            Boolean.TryParse(DirectCast(DlgValues("AllowEdit"), String), _allowEdit)
            Boolean.TryParse(DirectCast(DlgValues("AllowCreateDirectory"), String), _allowCreateDirectory)
            Boolean.TryParse(DirectCast(DlgValues("AllowRename"), String), _allowRename)
            Boolean.TryParse(DirectCast(DlgValues("DemoMode"), String), _demoMode)
            Boolean.TryParse(DirectCast(DlgValues("UseRelativePaths"), String), _useRelativePaths)

            _controlToFill = DirectCast(DlgValues("ControlToFill"), String)
            _returnFunction = DirectCast(DlgValues("ReturnFunction"), String)
            _fontName = DirectCast(DlgValues("FontName"), String)
            _fontSize = DirectCast(DlgValues("FontSize"), String)
            _tempExtension = DirectCast(DlgValues("TempExtension"), String)
            _currentCultureKey = DirectCast(DlgValues("CultureKey"), String)
        ElseIf (ConfigurationManager.AppSettings("UploadDirectory") IsNot Nothing) Then
            ' We read from Web.Config only when not in Datasource mode
            FillWithStringFromConfig(_uploadDirectory, "UploadDirectory")
            FillWithStringFromConfig(_fileTypes, "UploadFileTypes")
            _fileTypesArray = _fileTypes.Split(","c)
            FillWithStringFromConfig(_controlToFill, "UploadControlToFill")
            FillWithStringFromConfig(_returnFunction, "UploadReturnFunction")
        End If

        ' Remembers the host header of the first request that reaches this point, and only that
        ' one, in application state.
        If (_context.Application("HOST") Is Nothing) Then
            _context.Application("HOST") = _context.Request.Headers("HOST")
        End If

        ' This translates the text to the apropriterte language
        SetCulture()

        Dim FileTypes As New StringBuilder()

        Dim i As Integer
        ' Joins the types as an English-style list. For ["jpg","gif","png"] the result is
        ' "<b>.jpg</b>, <b>.gif</b> or <b>.png</b>". Entries before the second-to-last get a
        ' comma, the second-to-last gets the translated "or", and the last gets nothing.
        For i = 0 To _fileTypesArray.Length - 1
            FileTypes.Append("<b>.")
            FileTypes.Append(_fileTypesArray(i).ToLower())
            FileTypes.Append("</b>")

            If (i < _fileTypesArray.Length - 2) Then
                FileTypes.Append(", ")

            ElseIf (i < _fileTypesArray.Length - 1) Then
                FileTypes.Append(" ")
                FileTypes.Append(GetTranslation("or"))
                FileTypes.Append(" ")
            End If
        Next


        _fileTypesText = FileTypes.ToString()
        ' The <%=Sizes%> marker stays in place until the size text below is ready. It is then
        ' replaced with the size phrase, or removed when there are no limits.
        _uploadMsg = GetTranslation("Please select a file of the type") + " " + _fileTypesText + " <%=Sizes%> " + GetTranslation("by clicking the \""Find..\"" and the \""Upload\"" button!")
        _msgWrongSize = GetTranslation("The selected file does not match the requirements. Accepted are files with") + " "

        Dim minW As String = Nothing
        Dim SizeMsg As New StringBuilder(_msgWrongSize)

        ' The equality test comes first, so equal min and max produce "the exact width of". For
        ' example, min 100 and max 100 give "the exact width of 100 px". The outer test rules out
        ' the case where both are -1. minW keeps a template with <%=min%> and <%=max%> markers for
        ' the upload message.
        If (_maxWidth <> -1 OrElse _minWidth <> -1) Then

            If (_maxWidth = _minWidth) Then
                SizeMsg.Append(GetTranslation("the exact width of"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_minWidth.ToString())
                SizeMsg.Append(" px")
                minW = GetTranslation("the exact width of") + " <%=min%> px"

            ElseIf (_maxWidth = -1 AndAlso _minWidth <> -1) Then
                SizeMsg.Append(GetTranslation("a minimal width of"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_minWidth.ToString())
                SizeMsg.Append(" px")
                minW = GetTranslation("a minimal width of") + " <%=min%> px"

            ElseIf (_maxWidth <> -1 AndAlso _minWidth = -1) Then
                SizeMsg.Append(GetTranslation("a maximal width of"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_maxWidth.ToString())
                SizeMsg.Append(" px")
                minW = GetTranslation("a maximal width of") + " <%=max%> px"

            ElseIf (_maxWidth <> -1 AndAlso _minWidth <> -1) Then
                SizeMsg.Append(GetTranslation("a width from"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_minWidth.ToString())
                SizeMsg.Append(" px ")
                SizeMsg.Append(GetTranslation("to"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_maxWidth.ToString())
                SizeMsg.Append(" px")
                minW = GetTranslation("a width from") + " <%=min%> px " + GetTranslation("to") + " <%=max%> px"
            End If
        End If

        Dim minH As String = Nothing

        ' The height text follows the width text in the same sentence and is joined by the
        ' translated "and" only when a width rule was written.
        If (_maxHeight <> -1 OrElse _minHeight <> -1) Then
            If (minW IsNot Nothing) Then
                SizeMsg.Append(" ")
                SizeMsg.Append(GetTranslation("and"))
                SizeMsg.Append(" ")
            End If

            If (_maxHeight = _minHeight) Then
                SizeMsg.Append(GetTranslation("the exact height of"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_minHeight.ToString())
                SizeMsg.Append(" px")
                minH = GetTranslation("the exact height of") + " <%=min%> px"

            ElseIf (_maxHeight = -1 AndAlso _minHeight <> -1) Then
                SizeMsg.Append(GetTranslation("a minimal height of"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_minHeight.ToString())
                SizeMsg.Append(" px")
                minH = GetTranslation("a minimal height of") + " <%=min%> px"

            ElseIf (_maxHeight <> -1 AndAlso _minHeight = -1) Then
                SizeMsg.Append(GetTranslation("a maximal height of"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_maxHeight.ToString())
                SizeMsg.Append(" px")
                minH = GetTranslation("a maximal height of") + " <%=max%> px"

            ElseIf (_maxHeight <> -1 AndAlso _minHeight <> -1) Then
                SizeMsg.Append(GetTranslation("a height from"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_minHeight.ToString())
                SizeMsg.Append(" px ")
                SizeMsg.Append(GetTranslation("to"))
                SizeMsg.Append(" ")
                SizeMsg.Append(_maxHeight.ToString())
                SizeMsg.Append(" px")
                ' The height range template joins its bounds with " - ", not the translated "to".
                ' The wrong-size alert built above does use "to".
                minH = GetTranslation("a height from") + " <%=min%> px - <%=max%> px"
            End If
        End If

        SizeMsg.Append(".")
        _msgWrongSize = SizeMsg.ToString()

        ' Width markers are replaced before the height template is appended. Each Replace then
        ' touches only its own dimension's markers. For example, min width 50 and max height 300
        ' give " with a minimal width of 50 px and a maximal height of 300 px".
        If (_maxWidth <> -1 OrElse _maxHeight <> -1 OrElse _minWidth <> -1 OrElse _minHeight <> -1) Then
            Dim S As New StringBuilder(" ")


            S.Append(GetTranslation("with"))
            S.Append(" ")

            If (minW IsNot Nothing) Then
                S.Append(minW)
                S.Replace("<%=min%>", _minWidth.ToString())
                S.Replace("<%=max%>", _maxWidth.ToString())
            End If

            If (minW IsNot Nothing AndAlso minH IsNot Nothing) Then
                S.Append(" ")
                S.Append(GetTranslation("and"))
                S.Append(" ")
            End If

            If (minH IsNot Nothing) Then
                S.Append(minH)
                S.Replace("<%=min%>", _minHeight.ToString())
                S.Replace("<%=max%>", _maxHeight.ToString())
            End If


            _uploadMsg = _uploadMsg.Replace("<%=Sizes%>", S.ToString())
        Else
            _uploadMsg = _uploadMsg.Replace("<%=Sizes%>", "")
        End If

        ' Trailing spaces, such as those left when <%=Sizes%> was removed, are cut. A period is
        ' then added unless the message already ends with one.
        _uploadMsg = _uploadMsg.TrimEnd(" "c)

        If (_uploadMsg.Substring(_uploadMsg.Length - 1) <> ".") Then
            _uploadMsg += "."
        End If

        ' If MapPath throws, for example on a path outside the application, _virtualDirectory
        ' becomes Nothing and _uploadDirectory keeps its unmapped text.
        Try
            _virtualDirectory = _uploadDirectory
            _uploadDirectory = _context.Server.MapPath(_uploadDirectory)
        Catch
            _virtualDirectory = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The query value picks an embedded image. A bare name such as "pdf" becomes "file_pdf.gif".
    ''' Names that already contain ".gif" or ".jpg" are used as given. Unknown names fall back to
    ''' "file_unknown.gif". The image is decoded and saved again, as JPEG when the requested name
    ''' contains ".jpg" and as GIF otherwise.
    ''' </summary>
    Private Sub ServeImageFromeResource()
        ' For speed improvement we do not load Web.Config here 
        '
        Dim sname As String = _context.Request.QueryString("getfile")
        Dim file As String = "file_" + sname + ".gif"

        If (sname.IndexOf(".gif") > -1) Then
            file = sname

        ElseIf (sname.IndexOf(".jpg") > -1) Then
            file = sname
        End If

        Dim ca As Assembly
        ca = GetType(UploadHandler).Assembly

        Dim imageStream As Stream = ca.GetManifestResourceStream("MimeVex.Web.UI.Resource.ManageImage.images." + file)

        If (imageStream Is Nothing) Then
            imageStream = ca.GetManifestResourceStream("MimeVex.Web.UI.Resource.ManageImage.images.file_unknown.gif")
        End If

        Using img As Image = Image.FromStream(imageStream)
            img.Save(_context.Response.OutputStream, If(_context.Request.QueryString("getfile").IndexOf(".jpg") > -1, ImageFormat.Jpeg, ImageFormat.Gif))
        End Using

        _context.Response.End()
    End Sub

    ''' <summary>
    ''' Writes one option for each subdirectory, depth first, so that children follow their parent.
    ''' Each level is indented by two non-breaking spaces. The value is the relative path with a
    ''' trailing slash. An option is marked selected when the lower-cased file equals parent plus
    ''' name, for example "/sub" for parent "/" and folder "Sub".
    ''' </summary>
    Private Sub AddFolderToList(ByVal parent As String, ByVal response As HttpResponse, ByVal path As String, ByVal level As Integer, ByVal file As String)
        If (file Is Nothing) Then
            file = String.Empty
        End If

        Dim sd As String() = Directory.GetDirectories(path)
        For i As Integer = 0 To sd.Length - 1
            Dim spaces As String = String.Empty
            Dim j As Integer
            For j = 0 To level - 1
                spaces += "&nbsp;&nbsp;"
            Next

            Dim di As New DirectoryInfo(sd(i))
            response.Write("				<option value=""" + parent + di.Name + "/""" + If(file.ToLower() = parent + di.Name.ToLower(), " selected", "") + ">" + spaces + di.Name + "</option>" + vbLf)

            AddFolderToList(parent + di.Name + "/", response, sd(i), level + 1, file)
        Next
    End Sub

    ''' <summary>
    ''' Returns one row per subdirectory, marked "DIRECTORY", followed by one row per matching file.
    ''' For jpg, gif and png files the pixel size is read, and images outside the min and max limits
    ''' are dropped. The thumbnail size is then computed with the longer side set to 100.
    ''' </summary>
    Private Function GetFilesFromDir(ByVal path As String, ByVal extensions As String()) As System.Data.DataTable
        Dim fileTable As New System.Data.DataTable()
        fileTable.Columns.Add("Name", GetType(String))
        fileTable.Columns.Add("Type", GetType(String))
        fileTable.Columns.Add("Size", GetType(Integer))
        fileTable.Columns.Add("Width", GetType(Integer))
        fileTable.Columns.Add("Height", GetType(Integer))
        fileTable.Columns.Add("Created", GetType(DateTime))
        fileTable.Columns.Add("Modified", GetType(DateTime))
        fileTable.Columns.Add("Fullname", GetType(String))
        fileTable.Columns.Add("Dimensions", GetType(String))
        fileTable.Columns.Add("DPI", GetType(String))

        ' Directories first
        For Each dirName As String In Directory.GetDirectories(path)
            Dim di As New DirectoryInfo(dirName)
            Dim dirRow As System.Data.DataRow = fileTable.NewRow()
            dirRow("Name") = di.Name
            dirRow("Type") = "DIRECTORY"
            dirRow("Created") = di.CreationTime
            dirRow("Modified") = di.LastWriteTime
            dirRow("Fullname") = di.FullName
            fileTable.Rows.Add(dirRow)
        Next

        For extIdx As Integer = 0 To extensions.Length - 1
            ' Files are collected one pattern at a time. If the same extension appears twice in
            ' the list, its files are listed twice.
            For Each fileName As String In Directory.GetFiles(path, extensions(extIdx).ToLower())
                Dim fi As New FileInfo(fileName)
                Dim ext As String = fi.Extension.Replace(".", "").ToLower()
                Dim fitsConstraints As Boolean = True
                Dim thumbWidth As Integer = 16
                Dim thumbHeight As Integer = 16
                Dim origWidth As Integer = 0
                Dim origHeight As Integer = 0
                Dim factor As Decimal

                ' An image that cannot be decoded is still listed. It keeps the 16x16 defaults and
                ' origWidth 0, so the Dimensions, Width and Height columns stay empty, and the
                ' icons view then draws it as a generic icon.
                Try
                    Select Case ext
                        Case "jpg", "gif", "png"
                            Using img As New Bitmap(fi.FullName, False)
                                thumbWidth = img.Width
                                origWidth = thumbWidth
                                thumbHeight = img.Height
                                origHeight = thumbHeight
                            End Using

                            ' Only images within the size constraints are listed
                            If (_minWidth <> -1 AndAlso _minWidth > thumbWidth) Then
                                fitsConstraints = False
                            End If
                            If (_maxWidth <> -1 AndAlso _maxWidth < thumbWidth) Then
                                fitsConstraints = False
                            End If
                            If (_minHeight <> -1 AndAlso _minHeight > thumbHeight) Then
                                fitsConstraints = False
                            End If
                            If (_maxHeight <> -1 AndAlso _maxHeight < thumbHeight) Then
                                fitsConstraints = False
                            End If

                            ' Thumbnail size: the longer side becomes 100 pixel
                            If (thumbWidth > thumbHeight) Then
                                factor = Decimal.Divide(Decimal.Parse(thumbWidth.ToString()), 100D)
                                thumbWidth = 100
                                thumbHeight = Integer.Parse(Decimal.Round(Decimal.Divide(Decimal.Parse(thumbHeight.ToString()), factor), 0).ToString())
                            Else
                                factor = Decimal.Divide(Decimal.Parse(thumbHeight.ToString()), 100D)
                                thumbHeight = 100
                                thumbWidth = Integer.Parse(Decimal.Round(Decimal.Divide(Decimal.Parse(thumbWidth.ToString()), factor), 0).ToString())
                            End If
                    End Select
                Catch
                End Try

                If (fitsConstraints) Then
                    Dim fileRow As System.Data.DataRow = fileTable.NewRow()
                    fileRow("Name") = fi.Name
                    fileRow("Type") = fi.Extension.Replace(".", "")
                    ' Sizes are listed in whole kilobytes by integer division, so 1500 bytes shows
                    ' as 1 and anything under 1024 bytes shows as 0.
                    fileRow("Size") = fi.Length \ 1024L

                    If (origHeight > 0 AndAlso origWidth > 0) Then
                        fileRow("Dimensions") = origWidth & "x" & origHeight
                        fileRow("Width") = thumbWidth
                        fileRow("Height") = thumbHeight
                    End If

                    fileRow("Created") = fi.CreationTime
                    fileRow("Modified") = fi.LastWriteTime
                    fileRow("Fullname") = fi.FullName
                    fileTable.Rows.Add(fileRow)
                End If
            Next
        Next

        Return fileTable
    End Function

#Region "Private Methods"
    ''' <summary>
    ''' Empties and refills the table on every call. Hashtable.Add throws on a repeated key, so each
    ''' extension may appear only once below. An extension that is not listed here can only be
    ''' uploaded through the "*.*" wildcard.
    ''' </summary>
    Private Sub RegisterMimeTypes()
        If (_mime Is Nothing) Then
            _mime = New Hashtable()
        End If
        _mime.Clear()

        _mime.Add("pdf", "application/pdf|application/x-pdf|application/acrobat|applications/vnd.pdf|text/pdf|text/x-pdf")
        _mime.Add("ps", "application/postscript|application/ps|application/x-postscript|application/x-ps|text/postscript|application/x-postscript-not-eps")
        _mime.Add("fdf", "application/vnd.fdf")
        _mime.Add("doc", "application/msword|application/doc|appl/text|application/vnd.msword|application/vnd.ms-word|application/winword|application/word|application/x-msw6|application/x-msword|zz-application/zz-winassoc-doc")
        _mime.Add("dot", "application/msword|application/doc|appl/text|application/vnd.msword|application/vnd.ms-word|application/winword|application/word|application/x-msw6|application/x-msword|zz-application/zz-winassoc-doc")
        _mime.Add("rtf", "application/rtf|application/x-rtf|text/rtf|text/richtext|application/msword|application/doc|application/x-soffice")
        _mime.Add("xls", "application/excel|application/vnd.ms-excel")
        _mime.Add("csv", "text/comma-separated-values")
        _mime.Add("mpp", "application/vnd.ms-project|application/msproj|application/msproject|application/x-msproject|application/x-ms-project|application/x-dos_ms_project|application/mpp|zz-application/zz-winassoc-mpp")
        _mime.Add("mpt", "application/vnd.ms-project|application/msproj|application/msproject|application/x-msproject|application/x-ms-project|application/x-dos_ms_project|application/mpp|zz-application/zz-winassoc-mpp")
        _mime.Add("mdb", "application/msaccess|application/x-msaccess|application/vnd.msaccess|application/vnd.ms-access|application/mdb|application/x-mdb|zz-application/zz-winassoc-mdb")
        _mime.Add("adp", "application/msaccess")
        _mime.Add("ppt", "application/mspowerpoint|application/ms-powerpoint|application/mspowerpnt|application/vnd-mspowerpoint|application/vnd.ms-powerpoint|application/powerpoint|application/x-powerpoint|application/x-mspowerpoint")
        _mime.Add("pps", "application/mspowerpoint|application/ms-powerpoint|application/mspowerpnt|application/vnd-mspowerpoint|application/vnd.ms-powerpoint|application/powerpoint|application/x-powerpoint|application/x-mspowerpoint")
        _mime.Add("pot", "application/mspowerpoint|application/ms-powerpoint|application/mspowerpnt|application/vnd-mspowerpoint|application/vnd.ms-powerpoint|application/powerpoint|application/x-powerpoint|application/x-mspowerpoint")
        _mime.Add("pub", "application/mspublisher")
        _mime.Add("vdx", "application/octet-stream")
        _mime.Add("vsd", "application/octet-stream")
        _mime.Add("infopathxml", "text/xml")
        _mime.Add("swf", "application/x-shockwave-flash|application/x-shockwave-flash2-preview|application/futuresplash|image/vnd.rn-realflash")
        _mime.Add("qxp", "d.Quark.QuarkXPress|application/vnd.quark.quarkxpress")
        _mime.Add("qxd", "d.Quark.QuarkXPress|application/vnd.quark.quarkxpress")
        _mime.Add("qxt", "d.Quark.QuarkXPress|application/vnd.quark.quarkxpress")
        _mime.Add("qwd", "d.Quark.QuarkXPress|application/vnd.quark.quarkxpress")
        _mime.Add("qwt", "d.Quark.QuarkXPress|application/vnd.quark.quarkxpress")
        _mime.Add("qxl", "d.Quark.QuarkXPress|application/vnd.quark.quarkxpress")
        _mime.Add("qxb", "d.Quark.QuarkXPress|application/vnd.quark.quarkxpress")
        _mime.Add("cat", "application/vnd.ms-pki.seccat")
        _mime.Add("hlp", "application/octet-stream")
        _mime.Add("chm", "application/mshelp")
        _mime.Add("html", "text/html")
        _mime.Add("htm", "text/html")
        _mime.Add("text", "text/plain")
        _mime.Add("txt", "text/plain")
        _mime.Add("sln", "text/plain")
        _mime.Add("css", "text/css")
        _mime.Add("scc", "text/plain")
        _mime.Add("vsscc", "text/plain")
        _mime.Add("vssscc", "text/plain")
        _mime.Add("ics", "text/calendar")
        _mime.Add("xml", "text/xml")
        _mime.Add("xsl", "text/xml")
        _mime.Add("xslt", "text/xml")
        _mime.Add("xsd", "text/xml")
        _mime.Add("config", "text/xml")
        _mime.Add("disco", "text/xml")
        _mime.Add("resx", "text/xml")
        _mime.Add("sdl", "text/xml")
        _mime.Add("wsdl", "text/xml")
        _mime.Add("ttf", "application/octet-stream")
        _mime.Add("wmz", "application/x-zip-compressed")
        _mime.Add("acs", "application/octet-stream")
        _mime.Add("theme", "application/octet-stream")
        _mime.Add("csproj", "application/octet-stream")
        _mime.Add("vbproj", "application/octet-stream")
        _mime.Add("vcproj", "application/octet-stream")
        _mime.Add("vjsproj", "application/octet-stream")
        _mime.Add("com", "application/octet-stream")
        _mime.Add("dll", "application/octet-stream")
        _mime.Add("exe", "application/octet-stream")
        _mime.Add("icc", "application/octet-stream")
        _mime.Add("icm", "application/octet-stream")
        _mime.Add("msi", "application/octet-stream")
        _mime.Add("ocx", "application/octet-stream")
        _mime.Add("dsn", "application/octet-stream")
        _mime.Add("bat", "application/octet-stream")
        _mime.Add("cs", "application/octet-stream")
        _mime.Add("cls", "application/octet-stream")
        _mime.Add("cmd", "application/octet-stream")
        _mime.Add("ctl", "application/octet-stream")
        _mime.Add("exp", "application/octet-stream")
        _mime.Add("frm", "application/octet-stream")
        _mime.Add("hhp", "application/octet-stream")
        _mime.Add("ini", "application/octet-stream")
        _mime.Add("java", "application/octet-stream")
        _mime.Add("asp", "application/octet-stream")
        _mime.Add("aspx", "application/octet-stream")
        _mime.Add("asa", "application/octet-stream")
        _mime.Add("asax", "application/octet-stream")
        _mime.Add("js", "application/octet-stream")
        _mime.Add("jse", "application/octet-stream")
        _mime.Add("vb", "application/octet-stream")
        _mime.Add("vbe", "application/octet-stream")
        _mime.Add("lib", "application/octet-stream")
        _mime.Add("log", "application/octet-stream")
        _mime.Add("reg", "application/octet-stream")
        _mime.Add("resource", "application/octet-stream")
        _mime.Add("sct", "application/octet-stream")
        _mime.Add("vbg", "application/octet-stream")
        _mime.Add("vbp", "application/octet-stream")
        _mime.Add("vcs", "application/octet-stream")
        _mime.Add("vxd", "application/octet-stream")
        _mime.Add("wab", "application/octet-stream")
        _mime.Add("wip", "application/octet-stream")
        _mime.Add("wsc", "application/octet-stream")
        _mime.Add("gif", "image/gif")
        _mime.Add("bmp", "image/bmp")
        _mime.Add("jpg", "image/jpg|image/pjpeg|image/jpeg")
        _mime.Add("png", "application/x-ckn|application/png|application/x-png|image/bmp|image/png|image/x-png|image/x-quicktime|image/x-sgi|image/x-targa|image/x-tiff|image/x-xbitmap")
        _mime.Add("tif", "image/tiff")
        _mime.Add("tiff", "image/tiff")
        _mime.Add("rar", "application/rar")
        _mime.Add("zip", "application/zip")
        _mime.Add("tar", "application/x-tar")
        _mime.Add("gz", "application/x-gzip")
        _mime.Add("hqx", "application/binhex ")
        _mime.Add("ram", "audio/x-pn-realaudio")
        _mime.Add("mp3", "audio/mpeg")
        _mime.Add("aiff", "audio/aiff ")
        _mime.Add("mid", "audio/mid")
        _mime.Add("midi", "audio/midi")
        _mime.Add("mpg", "video/mpeg")
        _mime.Add("avi", "video/avi")
        _mime.Add("wav", "video/x-wav")
        _mime.Add("mht", "message/rfc822")
        _mime.Add("eml", "message/rfc822")
        _mime.Add("msg", "message/rfc822")

    End Sub

    Private Function AbsolutPath(ByVal value As String) As String
        If (_useRelativePaths) Then
            value = System.Text.RegularExpressions.Regex.Replace(value, System.Text.RegularExpressions.Regex.Escape(_context.Request.PhysicalApplicationPath), "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            value = value.Replace("\", "/")
            Return value
        Else
            Return value
        End If

    End Function


#End Region

#Region "Process Request"

    Private Sub WriteHtmlHead()
        WriteHtmlHead(GetTranslation("Select a file"))
    End Sub

    ''' <summary>
    ''' Writes the document head and styles only. Each caller writes its own body tag afterwards.
    ''' The browse frame gets a white background, Internet Explorer gets the system button colour,
    ''' and all other browsers get _backgroundColor.
    ''' </summary>
    Private Sub WriteHtmlHead(ByVal title As String)
        _context.Response.Write("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" + VbLf)
        _context.Response.Write("<html xmlns=""http://www.w3.org/1999/xhtml"" >" + VbLf)
        _context.Response.Write("<head>" + VbLf)
        _context.Response.Write("<title>" + title + "</title>" + VbLf)
        _context.Response.Write("<style type=""text/css"">" + vbLf + "<!--")
        _context.Response.Write("	body, td { font-family: " + _fontName + "; font-size: " + _fontSize + ";}" + vbLf)

        If (_context.Request.QueryString("mode") = "browse" AndAlso _context.Request.QueryString("upload") Is Nothing) Then
            _context.Response.Write("	body { background-color: #FFFFFF; border: 0px;}" + vbLf)

        ElseIf (_context.Request.Browser.Browser.ToUpper().IndexOf("IE") > -1) Then
            _context.Response.Write("	body { background-color: buttonface; border: 0px;}" + vbLf)

        Else
            _context.Response.Write("	body { background-color: " + _backgroundColor + "; border: 0px;}" + vbLf)

        End If

        _context.Response.Write("-->" + vbLf + "</style>" + vbLf)
        _context.Response.Write("</head>" + vbLf)
    End Sub

    Private Sub WriteHtmlFoot()
        _context.Response.Write("</body>" + vbLf)
        _context.Response.Write("</html>" + vbLf)

    End Sub

    ''' <summary>
    ''' Runs the whole upload check for each posted file first: type, existing name, byte limit,
    ''' then pixel limits after saving. After that it writes the dialog script and markup. The form
    ''' posts back here, so one method both receives the uploads and renders the page.
    ''' </summary>
    Private Sub RenderMainWindow()
 
        WriteHtmlHead(If(_context.Request.QueryString("mode") Is Nothing, GetTranslation("Select a file"), GetTranslation("Upload a file")))

        Dim sameFile As String = _translator.GetString("The selected file already exists! To upload the file rename it on your computer.")
        Dim wrongFileExt As String = _translator.GetString("The selected files type is not") + " " + _fileTypesText + "."
        Dim wrongFileSize As String = _translator.GetString("The selected files size is bigger than") & " " & _maxBytes & " kb."

        ' Mime type check
        Dim MimeTypes As New Hashtable()
        ' Each posted file is checked on its own. An alert written for one file does not stop the
        ' following files from being processed.
        Dim files() As String = _context.Request.Files.AllKeys

        For Idx As Integer = 0 To files.Length - 1
            Dim postedFile As HttpPostedFile = _context.Request.Files(Idx)
            Dim fileSaved As Boolean = False

            ' MimeTypes collects the accepted content types under keys made of extension plus
            ' index, such as "jpg0" and "jpg1". On the second and later files, Add throws at the
            ' first existing key and the empty catch skips it. The table built for the first file
            ' is therefore reused.
            RegisterMimeTypes()

            If (postedFile IsNot Nothing) Then

                ' Check mime type first
                Dim correctMime As String() 
                Dim correctExt As Boolean = False

                Dim fti As Integer
                For fti = 0 To _fileTypesArray.Length - 1

                    ' A "*.*" entry accepts any file without checking its content type or
                    ' extension.
                    If (_fileTypesArray(fti) = "*.*") Then
                        correctExt = True
                        Exit For
                    End If

                    If (_mime.ContainsKey(_fileTypesArray(fti))) Then

                        Try
                            Dim mimeStr As String = _mime(_fileTypesArray(fti)).ToString()
                            correctMime = mimeStr.Split("|"c)

                            Dim k As Integer
                            For k = 0 To correctMime.Length - 1
                                MimeTypes.Add(_fileTypesArray(fti) + k.ToString(), correctMime(k))
                            Next
                        Catch
                        End Try
                    End If
                Next

                ' A file is accepted only when both its content type and its extension are
                ' allowed. For example, "Photo.JPG" sent as "image/jpeg" passes, because the
                ' extension is compared in lower case and "image/jpeg" is listed for jpg.
                If ((MimeTypes.ContainsValue(postedFile.ContentType) AndAlso Array.IndexOf(_fileTypesArray, Path.GetExtension(postedFile.FileName).TrimStart("."c).ToLower()) > -1) OrElse correctExt) Then
                    Dim uploadDirectory As String = _uploadDirectory

                    ' The posted folder value is relative to the upload directory. Its first
                    ' character is dropped and the remaining slashes become path separators, so
                    ' "/sub/a" becomes "sub\a". The result is combined with the mapped upload
                    ' directory.
                    If (_context.Request.Form("folder") IsNot Nothing AndAlso (_context.Request.Form("folder")).Length > 0) Then
                        Dim pathToAppend As String = (_context.Request.Form("folder")).Substring(1).Replace("/"c, Path.DirectorySeparatorChar)

                        If (pathToAppend.Substring(0, 1) = "/") Then
                            pathToAppend = pathToAppend.Substring(1)
                        End If

                        uploadDirectory = IO.Path.Combine(_uploadDirectory, pathToAppend)
                    End If

                    ' A target folder outside the upload directory skips this file silently,
                    ' without an alert.
                    If (Not IsInsideUploadDirectory(uploadDirectory)) Then
                        Continue For
                    End If
                    ' We store in a  predefined directoy (take the file name without the path)
                    '
                    Dim FN As String = Path.GetFileName(postedFile.FileName)

                    ' Existing files are never overwritten. The user gets an alert, and the
                    ' browser steps back to the form.
                    If (File.Exists(Path.Combine(uploadDirectory, FN))) Then
                        ' If the file already exists on the server then show an alert message and go back
                        ' Do nothing is default action
                        '
                        _context.Response.Write("<script language=""JavaScript"">" + VbLf + "alert('" + FormatMessage(sameFile) + "');" + VbLf + "history.back();" + VbLf + "</script>" + vbLf)

                    Else
                        ' If the file size is bigger than allowd then show an alert message and go back
                        ' Do nothing is default action
                        '
                        Dim proceed As Boolean = True

                        ' The check uses ContentLength before anything is saved, so a rejected
                        ' file never reaches the disk.
                        If (_maxBytes <> -1 AndAlso postedFile.ContentLength > _maxBytes) Then
                            proceed = False

                            _context.Response.Write("<script language=""JavaScript"">" + VbLf + "alert('" + FormatMessage(wrongFileSize) + "');" + VbLf + "history.back();" + VbLf + "</script>" + vbLf)
                        End If

                        If (Not proceed) Then
                            Continue For
                        End If

                        ' If the file is not bigger than allowed we save it on the predefined server
                        postedFile.SaveAs(Path.Combine(uploadDirectory, FN))

                        ' And we check if the file is only of the allowed type
                        ' then we check if it is an image and then if it is within predefined constraints
                        '

                        fileSaved = True
                        ' Only these three extensions are measured after saving. The extension
                        ' comes from the client file name, after the last dot, in lower case.
                        Dim validImage As String() = New String() {"jpg", "gif", "png"}
                        Dim imgExt As String = postedFile.FileName.ToLower().Substring(postedFile.FileName.LastIndexOf(".") + 1)


                        If (validImage.Contains(imgExt)) Then
                            ' We use the bitmap class to calculate the size of the image
                            ' And if the size is not a permitted size the the image is deleted
                            ' and the upload dialogue is not closed but an alert message is shown
                            '
                            Dim imgWidth As Integer
                            Dim imgHeight As Integer

                            Using img As New Bitmap(Path.Combine(uploadDirectory, FN), False)
                                imgWidth = img.Width
                                imgHeight = img.Height
                            End Using

                            ' The limits are checked in this order: max width, min width, max
                            ' height, min height. The first one that fails deletes the saved file
                            ' and shows the combined wrong-size message. The remaining checks are
                            ' skipped.
                            If (_maxWidth <> -1 AndAlso imgWidth > _maxWidth) Then
                                File.Delete(Path.Combine(uploadDirectory, FN))
                                _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                                _context.Response.Write("	alert('" + FormatMessage(_msgWrongSize) + "');" + vbLf)
                                _context.Response.Write("	history.back();" + vbLf)
                                _context.Response.Write("</script>" + vbLf)

                                fileSaved = False
                            ElseIf (_minWidth <> -1 AndAlso imgWidth < _minWidth) Then
                                File.Delete(Path.Combine(uploadDirectory, FN))
                                _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                                _context.Response.Write("	alert('" + FormatMessage(_msgWrongSize) + "');" + vbLf)
                                _context.Response.Write("	history.back();" + vbLf)
                                _context.Response.Write("</script>" + vbLf)

                                fileSaved = False
                            ElseIf (_maxHeight <> -1 AndAlso imgHeight > _maxHeight) Then
                                File.Delete(Path.Combine(uploadDirectory, FN))
                                _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                                _context.Response.Write("	alert('" + FormatMessage(_msgWrongSize) + "');" + vbLf)
                                _context.Response.Write("	history.back();" + vbLf)
                                _context.Response.Write("</script>" + vbLf)

                                fileSaved = False
                            ElseIf (_minHeight <> -1 AndAlso imgHeight < _minHeight) Then
                                File.Delete(Path.Combine(uploadDirectory, FN))
                                _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                                _context.Response.Write("	alert('" + FormatMessage(_msgWrongSize) + "');" + vbLf)
                                _context.Response.Write("	history.back();" + vbLf)
                                _context.Response.Write("</script>" + vbLf)

                                fileSaved = False
                            End If
                        End If

                        ' Demo mode removes the file only after all checks have passed. fileSaved
                        ' stays True, so the dialog still redirects as if the upload had been
                        ' stored.
                        If (_demoMode) Then
                            File.Delete(Path.Combine(uploadDirectory, FN))
                        End If

                        If (fileSaved) Then
 
                            _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                            ' Reloads the whole dialog, not just a frame, with the new file
                            ' preselected. The posted folder plus the file name forms the
                            ' selectedfile value.
                            _context.Response.Write("top.location.href='" + _formName + "?Id=" + _context.Request.QueryString("Id") + "&selectedfile=" + (If(_context.Request.Form("folder") IsNot Nothing, _context.Request.Form("folder"), "")) + FN + "';" + vbLf)
                            _context.Response.Write("</script>" + vbLf)
                        End If
                    End If

                Else
                    ' If the file is not of the type allowed we show an alert message and go back
                    ' Do nothing is default action
                    '
                    _context.Response.Write("<script language=""JavaScript"">" + VbLf + "alert('" + FormatMessage(wrongFileExt) + "');" + VbLf + "history.back();" + VbLf + "</script>" + vbLf)

                End If
            End If
        Next

        _context.Response.Write("<script language=""javascript"">" + vbLf)
        _context.Response.Write("var Img = new Image();" + vbLf)
        _context.Response.Write("var currentFile = null;" + vbLf)
        _context.Response.Write("var isRootDir = true;" + vbLf)
        ' The client script starts on the source that matches the request: "local" when "upload"
        ' is in the query, and "web" otherwise. changeSource compares against this value and
        ' navigates only when the source changes.
        _context.Response.Write("var currentSource = '" + If(_context.Request.QueryString("upload") Is Nothing, "web", "local") + "';" + vbLf)
        _context.Response.Write("function fitSize()" + vbLf)
        _context.Response.Write("{" + vbLf)
        _context.Response.Write("	var h = ((window.innerHeight) ? window.innerHeight : document.body.clientHeight);" + vbLf)
        _context.Response.Write("	var w = ((window.innerWidth) ? window.innerWidth : document.body.clientWidth);" + vbLf)

        _context.Response.Write("	if(parseInt(h)!=0 && parseInt(w)!=0)" + vbLf)
        _context.Response.Write("	{" + vbLf)
        ' With the defaults, any window smaller than 580 pixels wide or 350 high is resized to
        ' 680x450. After the resize the inner size is measured again, so that the frames are sized
        ' to the new window.
        _context.Response.Write("		if(parseInt(h)<" & (_windowHeight - 100) & " || parseInt(w)<" & (_windowWidth - 100) & ")" + vbLf)
        _context.Response.Write("		{" + vbLf)
        _context.Response.Write("			try{window.resizeTo(" & _windowWidth & ", " & _windowHeight & ");}catch(e){document.location.reload();}" + vbLf)
        _context.Response.Write("			h = ((document.body.clientHeight) ? document.body.clientHeight : window.innerHeight);" + vbLf)
        _context.Response.Write("			w = ((document.body.clientWidth) ? document.body.clientWidth : window.innerWidth);" + vbLf)
        _context.Response.Write("		}" + vbLf)

        If (_context.Request.QueryString("upload") Is Nothing) Then
            _context.Response.Write("		try{")

            _context.Response.Write("		document.getElementById('files').style.height = 'auto';" + vbLf)
            ' The files frame fills the height left after 133 pixels for the toolbar and buttons.
            ' The file name box takes the width left after 430 pixels for the side panel and the
            ' preview.
            _context.Response.Write("		document.getElementById('files').style.height = (parseInt(h)-133) + 'px';" + vbLf)
            _context.Response.Write("		document.getElementById('inputfile').style.width =  (parseInt(w)-430) + 'px';" + vbLf)

            _context.Response.Write("		}catch(e){}")
        Else
            _context.Response.Write("		document.getElementById('files').style.height = 'auto';" + vbLf)
            _context.Response.Write("		document.getElementById('files').style.height=(parseInt(h)-133) + 'px';" + vbLf)

            If (_context.Request.Browser.Browser.ToUpper().IndexOf("IE") > -1) Then
                _context.Response.Write("		document.getElementById('UploadFile').style.width =  (parseInt(w)-430) + 'px';" + vbLf)
            End If
        End If

        _context.Response.Write("	}" + vbLf)
        _context.Response.Write("}" + vbLf)
        _context.Response.Write("function checkImage()" + vbLf)
        _context.Response.Write("{" + vbLf)
        _context.Response.Write("	return true;" + vbLf)
        _context.Response.Write("}" + vbLf)
        _context.Response.Write("" + vbLf)
        _context.Response.Write("function setImage()" + vbLf)
        _context.Response.Write("{" + vbLf)

        ' With no return function set, the chosen path is written into the opener's control and
        ' focused. Otherwise the opener function is called with the path, and any "()" in the
        ' configured name is removed first, so "onPick()" becomes "opener.onPick(value)".
        If (String.Empty.Equals(_returnFunction)) Then
            _context.Response.Write("	eval(""opener.document.getElementById('" + _controlToFill + "').value='"" + document.getElementById('inputfile').value" + If(_useRelativePaths, "", "") + " + ""'"");" + vbLf)
            _context.Response.Write("	eval(""opener.document.getElementById('" + _controlToFill + "').focus();"");" + vbLf)
        Else
            _context.Response.Write("	eval(""opener." + _returnFunction.Replace("()", "") + "(document.getElementById('inputfile').value" + If(_useRelativePaths, "", "") + ");"");" + vbLf)
        End If

        _context.Response.Write("	window.close();" + vbLf)
        _context.Response.Write("}" + vbLf)
        _context.Response.Write("" + vbLf)

        _context.Response.Write("function loadDirectory()" + vbLf)
        _context.Response.Write("{" + vbLf)

        If (_context.Request.QueryString("upload") Is Nothing) Then
            ' Points the files frame at browse mode with the chosen view and folder.
            ' RenderBrowseWindow reads these values back as "view" and "dir".
            _context.Response.Write("		var view = document.theForm.view.options[document.theForm.view.selectedIndex].value;" + vbLf)
            _context.Response.Write("		var dir = document.theForm.folder.options[document.theForm.folder.selectedIndex].value;" + vbLf)
            _context.Response.Write("		document.getElementById('files').src = '" + _context.Request.Path.Substring(_context.Request.Path.LastIndexOf("/") + 1) + "?mode=browse&Id=" + _context.Request.QueryString("Id") + "&view=' + view + '&dir=' + escape(dir);" + vbLf)
        End If

        _context.Response.Write("}" + vbLf)
        _context.Response.Write("" + vbLf)
        _context.Response.Write("" + vbLf)

        ' Does nothing when the same item is clicked twice. Otherwise it loads the preview frame,
        ' preferring the full path when one is given. In relative mode the file box gets the
        ' selected folder option plus the bare file name. Otherwise it gets the value as passed.
        _context.Response.Write("function selectImage(file, path)" + vbLf)
        _context.Response.Write("{" + vbLf)
        _context.Response.Write("		if(file!=currentFile){" + vbLf)
        _context.Response.Write("			currentFile = file;" + vbLf)

        _context.Response.Write("			if(path!=null){" + vbLf)
        _context.Response.Write("				document.getElementById('preview').src = '" + _formName + "?mode=preview&Id=" + _context.Request.QueryString("Id") + "&file='+path;" + vbLf)
        _context.Response.Write("			}else{" + vbLf)
        _context.Response.Write("				document.getElementById('preview').src = '" + _formName + "?mode=preview&Id=" + _context.Request.QueryString("Id") + "&file='+file;" + vbLf)
        _context.Response.Write("			}" + vbLf)
        If (_useRelativePaths) Then
            _context.Response.Write("		var obj = document.getElementById('inputfile'); if(obj!=null){ obj.value = document.getElementById('folder').options[document.getElementById('folder').selectedIndex].value + ((file.indexOf('/')>-1) ? file.substring(file.lastIndexOf('/')+1) : file) ;}" + vbLf)
        Else
            _context.Response.Write("		var obj = document.getElementById('inputfile'); if(obj!=null){ obj.value = file;}" + vbLf)
        End If
        _context.Response.Write("		}" + vbLf)
        _context.Response.Write("}" + vbLf)
        _context.Response.Write("" + vbLf)
        _context.Response.Write("function changeSource(computer)" + vbLf)
        _context.Response.Write("{" + vbLf)
        _context.Response.Write("	if(currentSource!=computer){" + vbLf)
        _context.Response.Write("		currentSource=computer;" + vbLf)
        _context.Response.Write("		if(computer=='local')" + vbLf)
        _context.Response.Write("		{" + vbLf)
        _context.Response.Write("			document.location = '" + _formName + "?Id=" + _context.Request.QueryString("Id") + "&upload=true';" + vbLf)
        _context.Response.Write("		}" + vbLf)
        _context.Response.Write("		else" + vbLf)
        _context.Response.Write("		{" + vbLf)
        _context.Response.Write("			document.location = '" + _formName + "?Id=" + _context.Request.QueryString("Id") + "';" + vbLf)
        _context.Response.Write("		}" + vbLf)
        _context.Response.Write("	}" + vbLf)
        _context.Response.Write("	else" + vbLf)
        _context.Response.Write("	{" + vbLf)
        _context.Response.Write("		window.status='';" + vbLf)
        _context.Response.Write("	}" + vbLf)
        _context.Response.Write("}" + vbLf)
        _context.Response.Write("" + vbLf)

        _context.Response.Write("function selectFolder(path)" + vbLf)
        _context.Response.Write("{" + vbLf)
        _context.Response.Write("	var obj = document.getElementById('folder');" + vbLf)
        _context.Response.Write("	for(i=0; i<obj.options.length; i++){" + vbLf)
        _context.Response.Write("		if(obj.options[i].value==path)" + vbLf)
        _context.Response.Write("		{" + vbLf)
        _context.Response.Write("			obj.selectedIndex = i;" + vbLf)
        _context.Response.Write("			loadDirectory();" + vbLf)
        _context.Response.Write("			document.getElementById('dir_up').src = ((obj.selectedIndex==0) ? '" + _context.Request.Path + "?getfile=toolbar_dirup_grey.gif' : '" + _context.Request.Path + "?getfile=toolbar_dirup.gif');" + vbLf)
        _context.Response.Write("			break;" + vbLf)
        _context.Response.Write("		}" + vbLf)
        _context.Response.Write("	}" + vbLf)
        _context.Response.Write("}" + vbLf)
        ' Finds the parent of the selected option by cutting its last path segment: "/a/b/" gives
        ' "/a/". When the result is "/", the parent is the root option, whose value is "".
        _context.Response.Write("function selectParentFolder()" + vbLf)
        _context.Response.Write("{" + vbLf)
        _context.Response.Write("	var obj = document.getElementById('folder');" + vbLf)
        _context.Response.Write("	for(i=0; i<obj.options.length; i++){" + vbLf)
        _context.Response.Write("		if(obj.options[i].value==obj.options[obj.selectedIndex].value.substring(0, obj.options[obj.selectedIndex].value.substring(0, obj.options[obj.selectedIndex].value.length-1).lastIndexOf('/')+1) || obj.options[obj.selectedIndex].value.substring(0, obj.options[obj.selectedIndex].value.substring(0, obj.options[obj.selectedIndex].value.length-1).lastIndexOf('/')+1)=='/' && obj.options[i].value=='')" + vbLf)
        _context.Response.Write("		{" + vbLf)
        _context.Response.Write("			obj.selectedIndex = i;" + vbLf)
        _context.Response.Write("			loadDirectory();" + vbLf)
        _context.Response.Write("			break;" + vbLf)
        _context.Response.Write("		}" + vbLf)
        _context.Response.Write("	}" + vbLf)
        _context.Response.Write("}" + vbLf)



        ' The value arrives through LoadSettings from the dialog values. Emitting the call inside
        ' this script switches to the upload tab as soon as the page loads.
        If (_showUploadFirst) Then
            _context.Response.Write(vbLf + "changeSource('local');" + vbLf)
            _showUploadFirst = False
        End If

        _context.Response.Write("</script>" + vbLf)
        _context.Response.Write("<body style=""border: 0px; margin: 0px;"" dir=""" + GetTranslation("dir") + """ OnLoad=""fitSize();"" OnResize=""fitSize();"">" + vbLf)
        ' The multipart POST returns to this handler with the same Id. On that request the posted
        ' files appear in Request.Files and are handled at the start of this method.
        _context.Response.Write("<form name=""theForm"" onSubmit=""return checkImage();"" enctype=""multipart/form-data"" method=""POST"" action=""" + _formName + "?Id=" + _context.Request.QueryString("Id") + """>" + vbLf)
        _context.Response.Write("<table width=""100%"" height=""90%"" border=""0"" cellpadding=""0"" cellspacing=""0"">" + vbLf)
        _context.Response.Write("	<tr>" + vbLf)
        _context.Response.Write("		<td width=""77"" height=""32"" align=""right"" nowrap>" + If(_context.Request.QueryString("upload") IsNot Nothing, _translator.GetString("Save in"), _translator.GetString("Look in")) + ":</td>" + vbLf)
        _context.Response.Write("		<td rowspan=""5""><img src=""" + _context.Request.Path + "?getfile=spacer.gif"" width=""5""></td>" + vbLf)
        _context.Response.Write("		<td colspan=""2"">" + vbLf)
        _context.Response.Write("			<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td width=""100%""><nobr>")
        _context.Response.Write("			<select name=""folder"" id=""folder"" style=""width: 100%;"" onChange=""var du = document.getElementById('dir_up'); if(this.selectedIndex!=0){du.src='" + _context.Request.Path + "?getfile=toolbar_dirup.gif';}else{du.src='" + _context.Request.Path + "?getfile=toolbar_dirup_grey.gif';} loadDirectory();"">" + vbLf)

        ' The upload directory as a virtual path with exactly one trailing slash, such as "/up/".
        ' It stays Nothing when mapping failed in LoadSettings.
        Dim baseRelativeUploadDirectory As String = Nothing
        If Not _virtualDirectory Is Nothing Then
            baseRelativeUploadDirectory = _virtualDirectory.Replace("//", "/")
            If baseRelativeUploadDirectory.Substring(baseRelativeUploadDirectory.Length - 1) <> "/" Then
                baseRelativeUploadDirectory += "/"
            End If
        End If

        Dim dd As New DirectoryInfo(_uploadDirectory)
        ' The root folder option has an empty value. selectParentFolder and the up button rely on
        ' index 0 being the root.
        _context.Response.Write("				<option value="""">" + dd.Name + "</option>" + vbLf)

        Dim selectedDir As String = _context.Request.QueryString("selectedfile")

        If (selectedDir IsNot Nothing AndAlso selectedDir.Length > 0) Then
            If (selectedDir.IndexOf("/") > -1) Then
                Dim tmpDir As String = selectedDir

                If (selectedDir.ToLower().IndexOf(baseRelativeUploadDirectory.ToLower()) = -1) Then
                    '' We are dealing with a absolut pat like /myimages/tmp_uploads/test.jpg and must ad the virtual folder
                    tmpDir = baseRelativeUploadDirectory + selectedDir
                End If

                tmpDir = tmpDir.Replace("//", "/")
                selectedDir = _context.Server.MapPath(tmpDir).ToLower().ToLower().Replace(_uploadDirectory.ToLower(), "").Replace("\", "/")

                If (selectedDir.IndexOf("/") > -1) Then
                    selectedDir = (If((selectedDir.Substring(0, 1) <> "/"), "/", "")) + selectedDir.Substring(0, selectedDir.LastIndexOf("/"))
                Else
                    selectedDir = String.Empty
                End If
            Else
                selectedDir = String.Empty
            End If
        End If


        ' If the file is selected by the Editor and an subdirectroy
        ' is selected the file has that directory as prefix  
        '
        If (_context.Request.QueryString("selectedfolder") IsNot Nothing) Then
            selectedDir = _context.Request.QueryString("selectedfolder")
            Dim rootDir As String = AbsolutPath(_uploadDirectory)
            If (selectedDir + "/" = rootDir) Then
                selectedDir = ""
            End If

            selectedDir = selectedDir.Replace(rootDir, "")

            If (selectedDir.Length > 0) Then
                selectedDir = (If((selectedDir.Substring(0, 1) <> "/"), "/", "")) + selectedDir
            End If
        End If

        ' Starts at indentation level 1 under the root option. The folder computed above is passed
        ' in so that the matching option is preselected.
        AddFolderToList("/", _context.Response, _uploadDirectory, 1, selectedDir)

        Dim sd As String() = Directory.GetDirectories(_uploadDirectory)

        _context.Response.Write("			</select></td><td><nobr>")

        ' The up arrow appears only when the upload root has subdirectories. Otherwise a spacer
        ' keeps the layout in place.
        If (sd.Length > 0) Then
            _context.Response.Write("<a OnMouseDown=""if(document.getElementById('folder').selectedIndex>0){selectParentFolder(); loadDirectory();} window.status='';return true;"" OnMouseUp=""if(document.getElementById('folder').selectedIndex>0){document.getElementById('dir_up').src = '" + _context.Request.Path + "?getfile=toolbar_dirup_over.gif'}else{document.getElementById('dir_up').src = '" + _context.Request.Path + "?getfile=toolbar_dirup_grey.gif'}"" OnMouseOut=""if(document.getElementById('folder').selectedIndex>0){document.getElementById('dir_up').src = '" + _context.Request.Path + "?getfile=toolbar_dirup.gif'}else{document.getElementById('dir_up').src = '" + _context.Request.Path + "?getfile=toolbar_dirup_grey.gif'} window.status=''; return true;"" OnMouseOver=""if(document.getElementById('folder').selectedIndex>0){document.getElementById('dir_up').src = '" + _context.Request.Path + "?getfile=toolbar_dirup_over.gif'}else{document.getElementById('dir_up').src = '" + _context.Request.Path + "?getfile=toolbar_dirup_grey.gif'} window.status='" + GetTranslation("Up") + "'; return true;"" title=""" + GetTranslation("Up") + """ href=""javascript: //""><img align=""absmiddle"" id=""dir_up"" vspace=""0"" src=""" + _context.Request.Path + "?getfile=toolbar_dirup_grey.gif"" border=""0"" /></a>")

            _context.Response.Write("<script langauge=""Javascript"">" + vbLf + "if(document.getElementById('folder').selectedIndex>0){document.getElementById('dir_up').src = '" + _context.Request.Path + "?getfile=toolbar_dirup.gif'}else{document.getElementById('dir_up').src = '" + _context.Request.Path + "?getfile=toolbar_dirup_grey.gif'}" + vbLf + "</script>")
        Else
            _context.Response.Write("<img align=""absmiddle"" vspace=""0"" src=""" + _context.Request.Path + "?getfile=spacer.gif"" border=""0"" />")
        End If

        ' The create, rename, delete and view controls appear only on the web tab. Each action
        ' reloads the files frame with mode=browse and an action parameter, and ProcessRequest
        ' carries out the action before that frame renders.
        If (_context.Request.QueryString("upload") Is Nothing) Then

            If (_allowCreateDirectory) Then
                ' The new folder path is the selected folder option plus the name the user typed.
                ' selectedfolder is taken from the folder part of the file box, so the listing
                ' returns to where the user was.
                _context.Response.Write(vbLf + vbLf + "<a  OnMouseOut=""document.getElementById('toolbarDirnew').src='" + _context.Request.Path + "?getfile=toolbar_dirnew.gif'; window.status=''; return true;"" OnMouseOver=""document.getElementById('toolbarDirnew').src='" + _context.Request.Path + "?getfile=toolbar_dirnew_over.gif'; window.status='" + GetTranslation("Create directory ...") + "'; return true;"" title=""" + GetTranslation("Create directory ...") + """ " + vbLf + "href=""javascript: //"" OnClick=""window.status=''; var fld=prompt('" + GetTranslation("Name of the directory:") + "',''); if(fld!=null){ document.getElementById('files').src = '" + _context.Request.Path + "?Id=" + _context.Request.QueryString("Id") + "&mode=browse&selectedfolder=' + ((document.getElementById('inputfile').value.indexOf('/')>-1) ? document.getElementById('inputfile').value.substring(0,document.getElementById('inputfile').value.lastIndexOf('/')) : document.getElementById('inputfile').value) + '&createfolder=' + document.theForm.folder.options[document.theForm.folder.selectedIndex].value + fld; return false;} ""><img id=""toolbarDirnew"" align=""absmiddle"" vspace=""0"" src=""" + _context.Request.Path + "?getfile=toolbar_dirnew.gif"" border=""0"" /></a>")
            End If

            If (_allowRename) Then
                ' The prompt is prefilled with the current item's last path segment. The rename
                ' request carries the full current path and the typed name as separate query
                ' values.
                _context.Response.Write(vbLf + vbLf + "<a OnMouseOut=""document.getElementById('toolbarRename').src='" + _context.Request.Path + "?getfile=toolbar_rename.gif'; window.status=''; return true;"" OnMouseOver=""document.getElementById('toolbarRename').src='" + _context.Request.Path + "?getfile=toolbar_rename_over.gif'; window.status='" + GetTranslation("Rename ...") + "'; return true;"" title=""" + GetTranslation("Rename ...") + """ href=""javascript: //"" OnClick=""window.status=''; if(currentFile==null){alert('" + GetTranslation("Please select a file or a directory to rename first.").Replace("'", "\'") + "');}else{ var newname = prompt('" + GetTranslation("Name").Replace("'", "\'") + ":', ((currentFile.indexOf('/')==-1) ? currentFile : currentFile.substring(currentFile.lastIndexOf('/')+1)) ); if(newname!=null){document.getElementById('files').src = '" + _context.Request.Path + "?Id=" + _context.Request.QueryString("Id") + "&mode=browse&selectedfolder=' + document.getElementById('inputfile').value.substring(0,document.getElementById('inputfile').value.lastIndexOf('/')) + '&rename=' + currentFile + '&newname=' + newname.replace('\\',''); return false;}}""><img id=""toolbarRename"" align=""absmiddle"" vspace=""0"" src=""" + _context.Request.Path + "?getfile=toolbar_rename.gif"" border=""0"" /></a>")
            End If

            If (_allowDelete) Then
                _context.Response.Write(vbLf + vbLf + "<a OnMouseOut=""document.getElementById('toolbarDel').src='" + _context.Request.Path + "?getfile=toolbar_delete.gif'; window.status=''; return true;"" OnMouseOver=""document.getElementById('toolbarDel').src='" + _context.Request.Path + "?getfile=toolbar_delete_over.gif'; window.status='" + GetTranslation("Delete ...") + "'; return true;"" title=""" + GetTranslation("Delete ...") + """ href=""javascript: //"" OnClick=""window.status=''; if(currentFile==null){alert('" + GetTranslation("Please select a file or a directory to delete first.").Replace("'", "\'") + "');}else{ if(confirm('" + GetTranslation("Do you really want to delete the file or directory %1?").ToString().Replace("'", "\'").Replace("%1", "\'<%=File%>\'") + "'.replace('<%=File%>', currentFile) )){document.getElementById('files').src = '" + _context.Request.Path + "?Id=" + _context.Request.QueryString("Id") + "&mode=browse&selectedfolder=' + document.getElementById('inputfile').value.substring(0,document.getElementById('inputfile').value.lastIndexOf('/')) + '&delete=' + currentFile; return false;}}""><img id=""toolbarDel"" align=""absmiddle"" vspace=""0"" src=""" + _context.Request.Path + "?getfile=toolbar_delete.gif"" border=""0"" /></a>")
            End If

            Dim vd As String


            ' The view choice is remembered in the "UplDlgView" cookie. RenderBrowseWindow sets
            ' that cookie whenever a view is chosen, and the default is "List".
            vd = "List"
            If (_context.Request.Cookies("UplDlgView") IsNot Nothing) Then
                vd = _context.Request.Cookies("UplDlgView").Value()
            End If

            _context.Response.Write(vbLf + vbLf + "<a OnClick=""window.status='';return true;"" href=""javascript: var x = document.getElementById('view'); if((x.selectedIndex+1)==x.options.length){x.selectedIndex = 0;}else{x.selectedIndex = (parseInt(x.selectedIndex)+1);} loadDirectory();"" OnMouseOut=""document.getElementById('toolbarView').src='" + _context.Request.Path + "?getfile=toolbar_view.gif'; window.status=''; return true;"" OnMouseOver=""document.getElementById('toolbarView').src='" + _context.Request.Path + "?getfile=toolbar_view_over.gif'; window.status='" + GetTranslation("View") + "'; return true;""><img align=""absmiddle"" vspace=""0"" title=""" + GetTranslation("View") + """ src=""" + _context.Request.Path + "?getfile=toolbar_view.gif"" id=""toolbarView"" border=""0"" /></a>")
            _context.Response.Write("			<select name=""view"" id=""view"" onChange=""loadDirectory();"">" + vbLf)
            _context.Response.Write("				<option value=""List"" " + If(vd = "List", "selected", "") + ">" + GetTranslation("List") + "</option>" + vbLf)
            _context.Response.Write("				<option value=""Icons"" " + If(vd = "Icons", "selected", "") + ">" + GetTranslation("Thumbnails") + "</option>" + vbLf)
            _context.Response.Write("			</select></nobr>")

        End If

        _context.Response.Write("			</td></tr></table>" + vbLf)
        _context.Response.Write("		</td>" + vbLf)


        _context.Response.Write("		<td rowspan=5 background=" + _context.Request.Path + "?getfile=seperator_h.gif><img src=" + _context.Request.Path + "?getfile=seperator_h.gif width=10 height=1></td>" + vbLf)
        _context.Response.Write("		<td rowspan=4 align=center valign=top>" + vbLf)
        _context.Response.Write("			<input type=""hidden"" name=""path"" value=""" + _context.Request.QueryString("path") + """>" + vbLf)
        ' The preview frame first loads the short "loading" page. The timed script at the end of
        ' this method then points it at the real preview.
        _context.Response.Write("			<iframe frameborder=""0"" scrolling=""no"" id=""preview"" name=""preview"" width=""170"" height=""290"" marginheight=""0"" marginwidth=""0"" style=""border: 0px;"" src=""" + _formName + "?mode=loading&Id=" + _context.Request.QueryString("Id") + """></iframe>" + vbLf)
        _context.Response.Write("		</td>" + vbLf)
        _context.Response.Write("	</tr>" + vbLf)
        _context.Response.Write("	<tr>" + vbLf)
        _context.Response.Write("		<td style=""width: 85px; border: 1px #CAC7B9 solid; border-top: 1px #FFFFFF solid; border-left: 1px #FFFFFF solid;"" rowspan=""4"" bgcolor=""#F9F8F3"" valign=""top"">" + vbLf)
        _context.Response.Write(vbLf + "<!--// Web //-->" + vbLf + "<div style=""position: relative; cursor: hand;"" ")
        ' Only the tab that is not active is clickable. The web button gets its mouse handlers and
        ' link only on the upload tab, and the local button only on the web tab. The "_down" image
        ' marks the active tab.
        If (_context.Request.QueryString("upload") IsNot Nothing) Then
            _context.Response.Write("OnMouseOut=""document.getElementById('locWeb').src='" + _context.Request.Path + "?getfile=location_web" + If(_context.Request.QueryString("upload") Is Nothing, "_down", "") + ".jpg'; window.status=''; return true;"" OnMouseOver=""document.getElementById('locWeb').src='" + _context.Request.Path + "?getfile=location_web_over.jpg'; window.status='" + _translator.GetString("Internet Server") + "'; return true;"" OnMouseDown=""javascript:changeSource('web');""> " + vbTab + vbTab + "<a id=""web"" OnMouseOut=""document.getElementById('locWeb').src='" + _context.Request.Path + "?getfile=location_web" + If(_context.Request.QueryString("upload") Is Nothing, "_down", "") + ".jpg'; window.status=''; return true;"" OnMouseOver=""document.getElementById('locWeb').src='" + _context.Request.Path + "?getfile=location_web_over.jpg'; window.status='" + _translator.GetString("Internet Server") + "'; return true;"" href=""javascript:changeSource('web');"" style=""text-decoration: none; color: #000000;""")
        End If
        _context.Response.Write(">")

        _context.Response.Write("		<div style=""position: absolute; width: 85px; top: 40px; text-align: center;""><div align=""center"">")
        If (_context.Request.QueryString("upload") IsNot Nothing) Then
            _context.Response.Write("		<a id=""web"" OnMouseOut=""document.getElementById('locWeb').src='" + _context.Request.Path + "?getfile=location_web" + If(_context.Request.QueryString("upload") Is Nothing, "_down", "") + ".jpg'; window.status=''; return true;"" OnMouseOver=""document.getElementById('locWeb').src='" + _context.Request.Path + "?getfile=location_web_over.jpg'; window.status='" + _translator.GetString("Internet Server") + "'; return true;"" href=""javascript:changeSource('web');"" style=""text-decoration: none; color: #000000;"">")
        End If
        _context.Response.Write(_translator.GetString("Internet Server"))
        If (_context.Request.QueryString("upload") IsNot Nothing) Then
            _context.Response.Write("		</a>")
        End If
        _context.Response.Write("</div></div>")

        _context.Response.Write("		<img id=""locWeb"" border=""0"" src=""" + _context.Request.Path + "?getfile=location_web" + If(_context.Request.QueryString("upload") Is Nothing, "_down", "") + ".jpg"">")
        If (_context.Request.QueryString("upload") IsNot Nothing) Then
            _context.Response.Write("		</a>")
        End If
        _context.Response.Write("</div>" + vbLf + "<!--// Web:END //-->" + vbLf)

        ' The local-computer tab is shown only when uploading is allowed, so with the flag off the
        ' dialog offers browsing only.
        If (_allowUpload) Then
            _context.Response.Write("<div style=""position: relative; cursor: hand;"" ")
            If (_context.Request.QueryString("upload") Is Nothing) Then
                _context.Response.Write("OnMouseOut=""document.getElementById('locLoc').src='" + _context.Request.Path + "?getfile=location_local" + If(_context.Request.QueryString("upload") Is Nothing, "", "_down") + ".jpg'; window.status=''; return true;"" OnMouseOver=""document.getElementById('locLoc').src='" + _context.Request.Path + "?getfile=location_local_over.jpg'; window.status='" + _translator.GetString("Local Computer") + "'; return true;"" OnMouseDown=""javascript:changeSource('local');""> " + vbTab + vbTab + "<a id=""local"" OnMouseOut=""document.getElementById('locLoc').src='" + _context.Request.Path + "?getfile=location_local" + If(_context.Request.QueryString("upload") Is Nothing, "", "_down") + ".jpg'; window.status=''; return true;"" OnMouseOver=""document.getElementById('locLoc').src='" + _context.Request.Path + "?getfile=location_local_over.jpg'; window.status='" + _translator.GetString("Local Computer") + "'; return true;"" href=""javascript:changeSource('local');"" style=""text-decoration: none; color: #000000;""")
            End If
            _context.Response.Write(">")
            _context.Response.Write("		<div style=""position: absolute; width: 85px; top: 40px; text-align: center;""><div align=""center"">")
            If (_context.Request.QueryString("upload") Is Nothing) Then
                _context.Response.Write("		<a id=""local"" OnMouseOut=""document.getElementById('locLoc').src='" + _context.Request.Path + "?getfile=location_local" + If(_context.Request.QueryString("upload") Is Nothing, "", "_down") + ".jpg'; window.status=''; return true;"" OnMouseOver=""document.getElementById('locLoc').src='" + _context.Request.Path + "?getfile=location_local_over.jpg'; window.status='" + _translator.GetString("Local Computer") + "'; return true;"" href=""javascript:changeSource('local');"" style=""text-decoration: none; color: #000000;"">")
            End If
            _context.Response.Write(_translator.GetString("Local Computer"))
            If (_context.Request.QueryString("upload") Is Nothing) Then
                _context.Response.Write("</a>")
            End If
            _context.Response.Write("</div></div>")

            _context.Response.Write("		<img id=""locLoc"" border=""0"" src=""" + _context.Request.Path + "?getfile=location_local" + If(_context.Request.QueryString("upload") Is Nothing, "", "_down") + ".jpg"">")
            If (_context.Request.QueryString("upload") Is Nothing) Then
                _context.Response.Write("		</a>")
            End If
            _context.Response.Write("</div>")
        End If

        _context.Response.Write("		</td>" + vbLf)
        _context.Response.Write("	</tr>" + vbLf)
        _context.Response.Write("	<tr>" + vbLf)
        _context.Response.Write("		<td colspan=2>" + vbLf)

        _context.Response.Write("			<iframe frameborder=""0"" scrolling=""" + If(_context.Request.QueryString("upload") Is Nothing, "yes", "no") + """ id=""files"" " + If(_context.Request.QueryString("upload") Is Nothing, " style=""border: 1px #7F9DB9 solid;""", " style=""border: 1px #ECE9D8 none;""") + " name=""files"" width=""100%"" height=""100%"" marginheight=""0"" marginwidth=""0"" src=""" + _formName + "?Id=" + _context.Request.QueryString("Id") + "&mode=loading" + """></iframe>" + vbLf)
        _context.Response.Write("		</td>" + vbLf)
        _context.Response.Write("	</tr>" + vbLf)

        _context.Response.Write("	<tr>" + vbLf)
        _context.Response.Write("		<td colspan=2>&nbsp;</td>" + vbLf)
        _context.Response.Write("	</tr>" + vbLf)

        If (_context.Request.QueryString("upload") Is Nothing) Then
            _context.Response.Write("	<tr>" + vbLf + "		<td colspan=""2"" width=""100%"">")

            ' The file box starts with the selected file. In relative mode the root path is
            ' removed and a leading slash is added when the value contains a slash. If no file was
            ' selected, the Replace on Nothing throws, and the empty catch leaves the box empty.
            Dim ip As String = String.Empty
            Try
                If Not _useRelativePaths Then
                    ip = _context.Request.QueryString("selectedfile")
                Else
                    ip = DirectCast(_context.Request.QueryString("selectedfile"), String).Replace(AbsolutPath(_uploadDirectory), "")

                    If (ip.Substring(0, 1) <> "/" AndAlso ip.IndexOf("/") > -1) Then
                        ip = "/" + ip
                    End If

                End If

            Catch

            End Try

            Dim alignDir As String

            ' The Select and Cancel buttons align to the left when the translation reports
            ' right-to-left text.
            alignDir = "right"
            If (GetTranslation("dir") = "rtl") Then
                alignDir = "left"
            End If

            _context.Response.Write("			<table width=""100%"" border=""0"" cellspcaing=""0"" cellpadding=""0""><tr>")
            _context.Response.Write("		<td>" + GetTranslation("File") + ":</td>" + vbLf + "<td width=""100%""><input type=""text"" name=""inputfile"" id=""inputfile"" style=""width: 300px;"" value=""" + ip + """></td>" + vbLf)

            _context.Response.Write("			<td align=""" + alignDir + """><input type=""button"" name=""submit"" style=""width: 80px;"" value=""" + GetTranslation("Select") + """ OnClick=""setImage()""></td></tr>" + vbLf)
            _context.Response.Write("	<tr>" + vbLf)
            _context.Response.Write("		<td colspan=""3"" align=""" & alignDir & """><input type=""button"" style=""width: 80px;"" onclick=""window.close();"" value=""" & GetTranslation("Cancel") & """ /></td>" + vbLf)
            _context.Response.Write("	</tr></table>" + vbLf)
        Else
            _context.Response.Write("	<tr>" + vbLf + "		<td colspan=""2"" width=""100%"">")
            _context.Response.Write("			<table width=""100%"" border=""0"" cellspcaing=""0"" cellpadding=""0""><tr><td>" + _translator.GetString("File") + ":</td>" + vbLf)
            _context.Response.Write("			<td width=""100%""> " + vbLf + "			<input type=""file"" ID=""UploadFile"" name=""UploadFile"" OnMouseOut=""if(this.value!=null&&this.value!=''){Img.src = this.value; selectImage('file:///' + this.value );}"" />" + vbLf + _
                "			</td><td align=""right""> " + vbLf + "			<input name=""submit"" type=""submit"" style=""width: 80px;"" value=""" + _translator.GetString("Upload") + """></td></tr>" + vbLf)
            _context.Response.Write("	<tr>" + vbLf)
            _context.Response.Write("		<td colspan=""3"" align=""right""><input type=""button"" style=""width: 80px;"" onclick=""window.close();"" value=""" + _translator.GetString("Cancel") + """ /></td>" + vbLf)
            _context.Response.Write("	</tr></table>" + vbLf)
        End If
        _context.Response.Write("		</td>" + vbLf)

        ' Rebuilds the selected file's virtual path from its name and the folder worked out
        ' earlier. Base "/up/", folder "/sub" and "a.jpg" give "/up//sub/a.jpg", which becomes
        ' "/up/sub/a.jpg". The files frame gets the same path without its leading slash,
        ' "up/sub/a.jpg".
        Dim sf As String = _context.Request.QueryString("selectedfile")
        Dim sfAdd As String = String.Empty

        If (sf IsNot Nothing) Then
            sf = sf.Substring(sf.LastIndexOf("/") + 1)

            If (sf.Length > 0) Then
                sf = (baseRelativeUploadDirectory + (If(selectedDir.Length > 0, selectedDir + "/", "")) + sf).Replace("//", "/")

                sfAdd = sf
                If (sfAdd.IndexOf("/") > -1) Then
                    sfAdd = sfAdd.Substring(sfAdd.IndexOf("/") + 1)
                End If
            End If
        End If

        _context.Response.Write("<script language=""JavaScript"">" + vbLf)
        ' Both frames are filled 10 ms after this script runs, so the page and its frames exist
        ' before their sources change.
        _context.Response.Write("setTimeout(""document.getElementById('preview').src  = '" + _formName + "?mode=preview&Id=" + _context.Request.QueryString("Id") + "&file=" + sf + "';"", 10);" + vbLf)
        _context.Response.Write("setTimeout(""document.getElementById('files').src  = '" + _formName + "?mode=browse&Id=" + _context.Request.QueryString("Id") + "&dir=" + selectedDir + "&file=" + sfAdd + If(_context.Request.QueryString("upload") Is Nothing, "", "&upload=true") + "';"", 10);" + vbLf)
        _context.Response.Write("</script>" + vbLf)
        _context.Response.Write("</td>" + vbLf)
        _context.Response.Write("	</tr>" + vbLf)
        _context.Response.Write("</table>")
        _context.Response.Write("</form>")
        WriteHtmlFoot()
    End Sub

    ''' <summary>
    ''' Writes the preview panel for one file. A path starting with "file" is a local file chosen on
    ''' the upload tab and is measured in the browser. Server files are measured here and scaled so
    ''' that their longer side is at most 125 pixels. Zoom, fit and edit controls follow when the
    ''' size is known.
    ''' </summary>
    Private Sub RenderPreviewWindow()
        WriteHtmlHead()
        _context.Response.Write("<body dir=""" + GetTranslation("dir") + """ style=""margin: 0px; border: 0px;"" >" + vbLf)

        Dim sText As String = GetTranslation("Preview")

        If (_context.Request.QueryString("file") IsNot Nothing) Then
            If ((_context.Request.QueryString("file") & "") <> "") Then
                Dim strPath As String = _context.Request.QueryString("file")

                _context.Response.Write("<table width=170 height=180 border=0 cellpadding=0 cellspacing=0>" + vbLf)
                _context.Response.Write("    <tr><td align=center valign=top>" + sText + "</td></tr>" + vbLf)

                Dim sEXT As String = strPath.Substring(strPath.LastIndexOf(".") + 1)

                Select Case sEXT

                    Case "jpeg", "jpg", "gif", "png"

                        Dim width As Integer = 0
                        Dim height As Integer = 0

                        ' A local file cannot be read by the server. The generated script loads it
                        ' into an Image object and computes the size text and the scaled size on
                        ' the client. If the image has not loaded yet, the page reloads after a
                        ' second.
                        If (strPath.Substring(0, 4) = "file") Then

                            strPath = strPath.Replace("\", "/")
                            _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                            _context.Response.Write("var Img = new Image();" + vbLf + "Img.src = '" + strPath + "';" + vbLf)
                            _context.Response.Write("var Imgwidth = (Img.width*1);" + vbLf + "var Imgheight = (Img.height*1);" + vbLf + "var sizeText = Imgwidth + ' x ' + Imgheight + ' px';" + vbLf + "var formatText = '" + sEXT.ToUpper() + "';" + vbLf + "var filesizeText = '';" + vbLf)

                            _context.Response.Write("if( Imgheight > Imgwidth )" + vbLf + "{" + vbLf + "    if( Imgheight>125 )" + vbLf + "    {" + vbLf + "        faktor = (Imgheight/125);" + vbLf + "        Imgwidth = (Imgwidth / faktor);" + vbLf + "        Imgheight = (Imgheight / faktor);" + vbLf + "    }" + vbLf + "}" + vbLf + "else" + vbLf + "{" + vbLf + "    if( Imgwidth>125 )" + vbLf + "    {" + vbLf + "        faktor = (Imgwidth/125);" + vbLf + "        Imgwidth = ((Imgwidth / faktor)+'').split('.')[0];" + vbLf + "        Imgheight = ((Imgheight / faktor)+'').split('.')[0];" + vbLf + "    }" + vbLf + "}" + vbLf + "var oih = Imgheight;" + vbLf + "var oiw = Imgwidth;" + vbLf + "if(Imgwidth==0){" & vbLf & _
                            vbTab + "setTimeout('document.location.reload()', 1000);" & vbLf & vbTab + "}" + vbLf)

                            _context.Response.Write("filesizeText = '? kb'" + vbLf & ";")

                            _context.Response.Write("</script>" + vbLf)
                        Else

                            _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                            _context.Response.Write("formatText='" + sEXT.ToUpper() + "';" + vbLf)

                            ' A failed measurement leaves width and height at -1. No size script
                            ' is written in that case, and the "could not be found" row is shown
                            ' below.
                            GetBitmapDimensions(strPath, width, height)

                            If (width > -1 AndAlso height > -1) Then
                                _context.Response.Write("var sizeText = '" & width & " x " & height & " px';" + vbLf)

                                ' We make the preview never bigger than 125 pixel and 
                                ' calculate the scala factor to predit th size of the pic in full size
                                Dim fact As Decimal
                                Dim faktor As Decimal

                                ' Only the longer side is capped at 125. A 500x300 image gives a
                                ' factor of 4 and a 125x75 preview. A square image takes neither
                                ' branch and keeps its size, so 200x200 stays 200x200.
                                If (width > height AndAlso width > 125) Then
                                    fact = Decimal.Parse((width).ToString()) / 125

                                    faktor = Decimal.Parse(width.ToString()) / fact
                                    width = Integer.Parse(faktor.ToString("n0"))

                                    faktor = Decimal.Parse(height.ToString()) / fact
                                    height = Integer.Parse(faktor.ToString("n0"))

                                ElseIf (height > width AndAlso height > 125) Then
                                    fact = Decimal.Parse(height.ToString()) / 125

                                    faktor = Decimal.Parse(width.ToString()) / fact
                                    width = Integer.Parse(faktor.ToString("n0"))

                                    height = Integer.Parse((Decimal.Parse(height.ToString()) / fact).ToString("n0"))
                                End If

                                _context.Response.Write("var Imgheight = " & height & ";" + vbLf)
                                _context.Response.Write("var Imgwidth = " & width & ";" + vbLf)

                                _context.Response.Write("var oih = Imgheight;" + vbLf)
                                _context.Response.Write("var oiw = Imgwidth;" + vbLf)

                                Dim msb As Decimal
                                Dim kb As Decimal
                                Dim mb As Decimal

                                ' The size is shown in bytes below 1024, in KB below 1024 KB, and
                                ' in MB above that, each with two decimals. For example, 2048
                                ' bytes shows as "2.00 KB" and 3145728 bytes as "3.00 MB".
                                msb = Decimal.Parse(GetFileInfo(strPath).Length.ToString())

                                If (msb < Decimal.Parse("1024")) Then
                                    _context.Response.Write("filesizeText = '" + msb.ToString("n2") + " bytes'" + vbLf & ";")

                                ElseIf ((msb/Decimal.Parse("1024")) < Decimal.Parse( "1024")) Then
                                    kb = (msb/Decimal.Parse("1024"))
                                    _context.Response.Write("filesizeText = '" + kb.ToString("n2") + " KB'" + vbLf & ";")
                                Else
                                    mb = (msb / Decimal.Parse("1024")) / Decimal.Parse("1024")
                                    _context.Response.Write("filesizeText = '" + mb.ToString("n2") + " MB'" + vbLf & ";")
                                End If


                            End If

                            _context.Response.Write("</script>" + vbLf)
                        End If

                        If (width > 0 AndAlso height > 0) Then

                            _context.Response.Write("<tr>" + vbLf + "<td align=""center"" valign=""top"">" + vbLf)
                            ' Zoom in and zoom out scale the current size by 1.5 and reload the
                            ' inner image frame with the new size. Fit best returns to the size
                            ' first computed, oiw by oih.
                            _context.Response.Write("<a title=""" + GetTranslation("Zoom in") + """ OnMouseOut=""document.getElementById('toolbarZoomin').src=document.getElementById('toolbarZoomin').src.replace('_over.gif','.gif'); window.status=''; return true;"" OnMouseOver=""document.getElementById('toolbarZoomin').src=document.getElementById('toolbarZoomin').src.replace('_over.gif','.gif').replace('.gif','_over.gif'); window.status=this.title; return true;"" href=""javascript://"" OnClick=""document.getElementById('pi').src = '" + _formName + "?mode=previewimage&Id=" + _context.Request.QueryString("Id") + "&ip=" + strPath + "&iw=' + (Imgwidth*1.5) + '&ih=' + (Imgheight*1.5); Imgwidth=(Imgwidth*1.5); Imgheight=(Imgheight*1.5);""><img align=""absmiddle"" id=""toolbarZoomin"" src=""" + _context.Request.Path + "?getfile=toolbar_zoomin.gif"" border=""0"" /></a>" + vbLf)
                            _context.Response.Write("<a title=""" + GetTranslation("Zoom out") + """ OnMouseOut=""document.getElementById('toolbarZoomout').src=document.getElementById('toolbarZoomout').src.replace('_over.gif','.gif'); window.status=''; return true;"" OnMouseOver=""document.getElementById('toolbarZoomout').src=document.getElementById('toolbarZoomout').src.replace('_over.gif','.gif').replace('.gif','_over.gif'); window.status=this.title; return true;"" href=""javascript://"" OnClick=""document.getElementById('pi').src = '" + _formName + "?mode=previewimage&Id=" + _context.Request.QueryString("Id") + "&ip=" + strPath + "&iw=' + (Imgwidth/1.5) + '&ih=' + (Imgheight/1.5); Imgwidth=(Imgwidth/1.5); Imgheight=(Imgheight/1.5);""><img align=""absmiddle"" id=""toolbarZoomout"" src=""" + _context.Request.Path + "?getfile=toolbar_zoomout.gif"" border=""0"" /></a>" + vbLf)
                            _context.Response.Write("<a id=""btnFull"" title=""" + GetTranslation("Fit best") + """ OnMouseOut=""document.getElementById('toolbarFitbest').src=document.getElementById('toolbarFitbest').src.replace('_over.gif','.gif'); window.status=''; return true;"" OnMouseOver=""document.getElementById('toolbarFitbest').src=document.getElementById('toolbarFitbest').src.replace('_over.gif','.gif').replace('.gif','_over.gif'); window.status=this.title; return true;"" href=""javascript://"" OnClick=""document.getElementById('pi').src = '" + _formName + "?mode=previewimage&Id=" + _context.Request.QueryString("Id") + "&ip=" + strPath + "&iw=' + (oiw) + '&ih=' + (oih); Imgwidth=(oiw); Imgheight=(oih);""><img align=""absmiddle"" id=""toolbarFitbest"" src=""" + _context.Request.Path + "?getfile=toolbar_fitbest.gif"" border=""0"" /></a>" + vbLf)

                            If (_allowEdit AndAlso Not _context.Request.QueryString("file").ToString().StartsWith("file:///")) Then
                                _context.Response.Write("<a title=""" + GetTranslation("Edit") + """ href=""#"" OnMouseOut=""document.getElementById('toolbaredit').src='" + _context.Request.Path + "?getfile=toolbar_edit.gif'; window.status=''; return true;"" OnMouseOver=""document.getElementById('toolbaredit').src='" + _context.Request.Path + "?getfile=toolbar_edit_over.gif'; window.status=this.title; return true;"" OnClick=""parent.location = '" + _formName + "?mode=edit&Id=" + _context.Request.QueryString("Id") + "&ip=" + strPath + "';""><img align=""absmiddle"" id=""toolbaredit"" src=""" + _context.Request.Path + "?getfile=toolbar_edit.gif"" border=""0"" /></a>" + vbLf)
                            End If

                            _context.Response.Write("</td>" + vbLf + "</tr>" + vbLf)
                            _context.Response.Write("<tr>" + vbLf + "<td>&nbsp;</td>" + vbLf + "</tr>" + vbLf)

                            _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                            _context.Response.Write("if(Imgwidth>0){" + vbLf)
                            _context.Response.Write("		document.writeln('<tr>\n<td align=""center"" valign=""middle"">\n');" + vbLf)
                            ' The image frame loads first without a size. One second later it is
                            ' reloaded with the computed width and height.
                            _context.Response.Write("		document.writeln('<iframe frameborder=""0"" style=""border: 0px; margin: 0px;"" id=""pi"" name=""pi"" width=""160"" height=""160"" src=""" + _formName + "?mode=previewimage&ip=" + strPath + "&Id=" + _context.Request.QueryString("Id") + """ marginheight=""0"" marginwidth=""0""></iframe>\n');" + vbLf)
                            _context.Response.Write("		document.writeln('</td>\n</tr>\n');" + vbLf)
                            _context.Response.Write("		setTimeout('document.getElementById(\'pi\').src = \'" + _formName + "?mode=previewimage&Id=" + _context.Request.QueryString("Id") + "&ip=" + strPath & _
                                "&iw=' + (oiw) + '&ih=' + (oih) + '\';', 1000);" + vbLf)
                            _context.Response.Write("		document.writeln('<tr>\n<td align=center valign=bottom>' + formatText + '<br/>'+filesizeText+'<br/>' + sizeText  + '</td>\n</tr>\n');" + vbLf)
                            _context.Response.Write("}" + vbLf)
                            _context.Response.Write("</script>" + vbLf)

                        Else
                            _context.Response.Write("<tr><td align=""center"">" + GetTranslation("The file could not be found.") + "</td></tr>")
                        End If

                End Select
                _context.Response.Write("</table>" + vbLf)
            End If
        End If

        WriteHtmlFoot()

    End Sub

    ''' <summary>
    ''' Shows the image only when the path ends in lower-case "gif", "jpg" or "png". A path of three
    ''' characters or fewer shows nothing. A missing size defaults to "0", and every value is
    ''' attribute-encoded before it is written.
    ''' </summary>
    Private Sub RenderPreviewImageWindow()
        WriteHtmlHead()
        _context.Response.Write("<body dir=""" + _translator.GetString("dir") + """  style=""margin: 0px; border: 0px;"">" + vbLf)

        Dim imageanme As String = If(_context.Request.QueryString("ip") IsNot Nothing, _context.Request.QueryString("ip"), "")
        Dim imageWidth As String = If(_context.Request.QueryString("iw") IsNot Nothing, _context.Request.QueryString("iw"), "0")
        Dim imageHeight As String = If(_context.Request.QueryString("ih") IsNot Nothing, _context.Request.QueryString("ih"), "0")

        If (imageanme.Length > 3) Then
            If (imageanme.Substring(imageanme.Length - 3) = "gif" OrElse imageanme.Substring(imageanme.Length - 3) = "jpg" OrElse imageanme.Substring(imageanme.Length - 3) = "png") Then
                _context.Response.Write("<div align=""center"" style=""vertical-align: middle;"">" + vbLf + "<img id=""previewimage"" src=""" + HttpUtility.HtmlAttributeEncode(imageanme) + """ width=""" + HttpUtility.HtmlAttributeEncode(imageWidth) + """ height=""" + HttpUtility.HtmlAttributeEncode(imageHeight) + """ align=""middle"" GALLERYIMG=""no"" />" + vbLf + "</div>" + vbLf)
            End If
        End If

        WriteHtmlFoot()
    End Sub

#Region "Edit Image"

    ''' <summary>
    ''' Every effect works on a temporary copy named after the original plus _tempExtension, and
    ''' then redirects with "e=true". A plain GET without "e" throws the copy away. Save copies it
    ''' over the original, SaveAs copies it to a new name, and Cancle deletes it.
    ''' </summary>
    Private Sub RenderEditorWindow()
        WriteHtmlHead(GetTranslation("Edit an image"))

        _context.Response.Write("<script language=""Javascript"">" + vbLf)
        _context.Response.Write("function fitSize()" + vbLf)
        _context.Response.Write("{" + vbLf)
        _context.Response.Write("	var h = ((window.innerHeight) ? window.innerHeight : document.body.clientHeight);" + vbLf)
        _context.Response.Write("	var w = ((window.innerWidth) ? window.innerWidth : document.body.clientWidth);" + vbLf)
        _context.Response.Write("	if(parseInt(h)!=0 && parseInt(w)!=0)" + vbLf)
        _context.Response.Write("	{" + vbLf)
        _context.Response.Write("		if(parseInt(h)<" & (_windowHeight - 100) & " || parseInt(w)<" & (_windowWidth - 100) & ")" + vbLf)
        _context.Response.Write("		{" + vbLf)
        _context.Response.Write("			window.resizeTo(" & _windowWidth & ", " & _windowHeight & ");" + vbLf)
        _context.Response.Write("			h = ((document.body.clientHeight) ? document.body.clientHeight : window.innerHeight);" + vbLf)
        _context.Response.Write("			w = ((document.body.clientWidth) ? document.body.clientWidth : window.innerWidth);" + vbLf)
        _context.Response.Write("		}" + vbLf)
        _context.Response.Write("		document.getElementById('edit').style.height = (parseInt(h)-30) + 'px';" + vbLf)

        _context.Response.Write("	}" + vbLf)
        _context.Response.Write("}" + vbLf)
        _context.Response.Write("</script>" + vbLf)
        _context.Response.Write("<body dir=""" + _translator.GetString("dir") + """ OnLoad=""fitSize();"" OnResize=""fitSize();"" marginheight=""0"" topmargin=""0"" marginwidth=""0"" leftmargin=""0"">" + vbLf)

        Dim effectBlur As String = _translator.GetString("Blur")
        Dim effectSharpen As String = _translator.GetString("Sharpen")
        Dim effectBrightness As String = _translator.GetString("Brightness")
        Dim effectGreyscale As String = _translator.GetString("Greyscale")
        Dim effectSave As String = _translator.GetString("Save")
        Dim effectScale As String = _translator.GetString("Scale")
        Dim effectCrop As String = _translator.GetString("Crop")
        Dim effectSelect As String = _translator.GetString("Select coordinates")
        Dim effectKeepProportions As String = _translator.GetString("Keep proportions")
        Dim effectRotate As String = _translator.GetString("Rotate")
        Dim effectSaveAs As String = _translator.GetString("Save As...")
        Dim effectName As String = _translator.GetString("Name")

        Dim imgWidth As Integer = 0
        Dim imgHeight As Integer = 0
        Dim ip As String = _context.Request.QueryString("ip")
        Dim FileName As String = _context.Server.MapPath(ip)
        ' An image outside the upload directory gets an empty page, with no form and no effect
        ' processing.
        If (Not IsInsideUploadDirectory(FileName)) Then
            WriteHtmlFoot()
            Return
        End If
        ' Any existing _tempExtension is removed before it is added again, so the temporary name
        ' never doubles: "/up/a.jpg" and "/up/a.jpg.tmp" both give "/up/a.jpg.tmp".
        Dim Ip_temp As String = ip.Replace(_tempExtension, "") + _tempExtension
        Dim FileName_Temp As String = FileName.Replace(_tempExtension, "") + _tempExtension
        Dim RealFilename As String = New FileInfo(FileName).Name

        ' Opening the editor fresh, by a GET without "e", discards a temporary copy left from an
        ' earlier session. The user therefore always starts from the saved file.
        If (_context.Request.RequestType = "GET" AndAlso _context.Request.QueryString("e") Is Nothing AndAlso File.Exists(FileName.Replace(_tempExtension, "") + _tempExtension)) Then
            File.Delete(FileName.Replace(_tempExtension, "") + _tempExtension)
        End If

        ' Once a temporary copy exists, ip, FileName and the temp targets all point at it. Every
        ' later effect then builds on the previous result rather than on the original.
        If (File.Exists(FileName.Replace(_tempExtension, "") + _tempExtension)) Then
            ip = ip.Replace(_tempExtension, "") + _tempExtension
            FileName = FileName.Replace(_tempExtension, "") + _tempExtension

            Ip_temp = ip
            FileName_Temp = FileName
        End If

        If (_context.Request.QueryString("ip") IsNot Nothing) Then
            ' The current size fills the scale fields and feeds the keep-proportions script.
            Using img As New Bitmap(FileName, False)
                imgWidth = img.Width
                imgHeight = img.Height
            End Using

            ' Deletes the temporary copy and returns to the dialog with the original file
            ' selected.
            If (_context.Request.Form("Cancle") IsNot Nothing) Then
                ' Clean the temp path

                If (File.Exists(FileName.Replace(_tempExtension, "") + _tempExtension)) Then
                    FileName = FileName.Replace(_tempExtension, "")
                    File.Delete(FileName.Replace(_tempExtension, "") + _tempExtension)
                End If

                ' Send back 
                _context.Response.Redirect(_context.Request.Path + "?Id=" + _context.Request.QueryString("Id") + "&selectedfile=" + AbsolutPath(ip.Replace(_tempExtension, "")))
            ElseIf (_context.Request.Form("SaveAs") IsNot Nothing) Then
                ' Only the last path segment of the typed name is kept, so the copy always lands
                ' in the image's own folder. If there are edits, the temporary copy is written to
                ' the new name and then deleted. If there are no edits and the name differs, the
                ' original is copied instead.
                Dim newname As String = _context.Request.Form("sfn")

                Try

                    If (newname.IndexOf("/") > -1) Then
                        newname = newname.Substring(newname.LastIndexOf("/") + 1)
                    End If

                    If (Not IsInsideUploadDirectory(Path.Combine(New FileInfo(FileName).Directory.FullName, newname))) Then
                        Throw New UnauthorizedAccessException()
                    End If

                    If (File.Exists(FileName.Replace(_tempExtension, "") + _tempExtension)) Then
                        ' We overwrite the original with the changes 
                        ' and delete the file with the _tempExtension extension
                        '
                        FileName = FileName.Replace(_tempExtension, "")
                        If (Not _demoMode) Then
                            File.Copy(FileName.Replace(_tempExtension, "") + _tempExtension, Path.Combine(New FileInfo(FileName).Directory.FullName, newname), True)
                        End If

                        ' The temporary copy is deleted even in demo mode, where nothing was
                        ' copied, so the edits are simply dropped.
                        File.Delete(FileName.Replace(_tempExtension, "") + _tempExtension)

                    ElseIf (RealFilename <> newname) Then
                        '' If no changes are made
                        File.Copy(FileName.Replace(_tempExtension, ""), Path.Combine(New FileInfo(FileName).Directory.FullName, newname), True)
                    End If

                    Try
                        ' The redirect swaps the original file name for the new one, so the dialog
                        ' selects the saved copy.
                        _context.Response.Redirect(_context.Request.Path + "?Id=" + _context.Request.QueryString("Id") + "&selectedfile=" + ip.Replace(_tempExtension, "").Replace(RealFilename, newname))
                    Catch
                    End Try
                Catch e As Exception
                    ' If we have a problem we render an alert mesage
                    If (_showExceptions) Then
                        _context.Response.Write("<script language=""javascript"">" + VbLf)
                        _context.Response.Write("alert('" + e.ToString().Replace("'", "\'").Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, "").Replace("\", "\\") + "');" + VbLf)
                        _context.Response.Write("document.location='" + _context.Request.Path + "?Id=" + _context.Request.QueryString("Id") + "&selectedfile=" + ip.Replace(_tempExtension, "").Replace(RealFilename, newname) + "'")
                        _context.Response.Write("</script>" + VbLf)
                    End If
                End Try


            ElseIf (_context.Request.Form("Save") IsNot Nothing) Then
                ' Without a temporary copy there is nothing to save, and the method just redirects
                ' back to the dialog.
                Try
                    If (File.Exists(FileName.Replace(_tempExtension, "") + _tempExtension)) Then
                        ' We overwrite the original with the changes 
                        ' and delete the file with the _tempExtension extension
                        '
                        FileName = FileName.Replace(_tempExtension, "")
                        If (Not _demoMode) Then
                            File.Copy(FileName.Replace(_tempExtension, "") + _tempExtension, FileName.Replace(_tempExtension, ""), True)
                        End If

                        File.Delete(FileName.Replace(_tempExtension, "") + _tempExtension)
                    End If

                    Try
                        _context.Response.Redirect(_context.Request.Path + "?Id=" + _context.Request.QueryString("Id") + "&selectedfile=" + ip.Replace(_tempExtension, ""))
                    Catch
                    End Try

                Catch e As Exception
                    ' If we have a problem we render an alert mesage
                    If (_showExceptions) Then
                        _context.Response.Write("<script language=""javascript"">" + VbLf)
                        _context.Response.Write("alert('" + e.ToString().Replace("'", "\'").Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, "").Replace("\", "\\") + "');" + VbLf)
                        _context.Response.Write("document.location='" + _context.Request.Path + "?Id=" + _context.Request.QueryString("Id") + "&selectedfile=" + ip.Replace(_tempExtension, "") + "'")
                        _context.Response.Write("</script>" + VbLf)
                    End If
                End Try

            ElseIf (_context.Request.Form("scale") IsNot Nothing) Then

                ' An empty pointer for the callback data of GetThumbnailImage, which is given no
                ' abort callback.
                Dim null As IntPtr = CType(Nothing, IntPtr)
                ' The image is read from a copy in memory, so the file is not held open and the result
                ' can be saved over it (the temp file, after an earlier edit).
                Dim imgOrig As Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(FileName)))

                Try
                    Dim imgWidthOut As Integer = Integer.Parse(_context.Request.Form("ImgWidth").ToString())
                    Dim imgHeightOut As Integer = Integer.Parse(_context.Request.Form("ImgHeight").ToString())

                    ' Only positive sizes are applied. Anything else, or a value that will not
                    ' parse, saves nothing, but the redirect below still runs.
                    If (imgWidthOut > 0 AndAlso imgHeightOut > 0) Then
                        Using imgProcessed As Image = imgOrig.GetThumbnailImage(imgWidthOut, imgHeightOut, Nothing, null)
                            imgProcessed.Save(FileName_Temp)
                        End Using
                        ip = Ip_temp
                    End If

                    imgWidth = imgWidthOut
                    imgHeight = imgHeightOut
                Catch

                End Try

                imgOrig.Dispose()

                ' "e=true" is put at the front of the query so that the next GET keeps the
                ' temporary copy. A later effect adds another "e=true", which still leaves "e"
                ' present.
                _context.Response.Redirect(_context.Request.RawUrl.Replace("?", "?e=true&"))

            ElseIf (_context.Request.Form("rotate") IsNot Nothing) Then
                Try
                    Dim imgOrig As Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(FileName)))

                    ' The selected number is applied counterclockwise: "90" maps to a 270-degree
                    ' clockwise turn and "270" to a 90-degree one. Any value other than 180 or 270
                    ' is treated as 90.
                    Select Case _context.Request.Form("RotateDegrees").ToString()
                        Case "180"
                            imgOrig.RotateFlip(System.Drawing.RotateFlipType.Rotate180FlipNone)
                        Case "270"
                            imgOrig.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)
                        Case Else
                            imgOrig.RotateFlip(System.Drawing.RotateFlipType.Rotate270FlipNone)
                    End Select

                    imgOrig.Save(FileName_Temp)
                    imgOrig.Dispose()

                    ip = Ip_temp
                Catch

                End Try

                _context.Response.Redirect(_context.Request.RawUrl.Replace("?", "?e=true&"))

            ElseIf (_context.Request.Form("CropImg") IsNot Nothing) Then

                Try
                    ' ImgC7 and ImgC8 are the left and top edges. ImgC3 and ImgC4 are used as the
                    ' right and bottom edges, so the output measures (C3 minus left) by (C4 minus
                    ' top). For example, left 10, top 20, C3 110 and C4 220 give a 100x200 result.
                    Dim imgLeft As Integer = Integer.Parse(_context.Request.Form("ImgC7").ToString())
                    Dim imgtop As Integer = Integer.Parse(_context.Request.Form("ImgC8").ToString())

                    Dim width As Integer = Integer.Parse(_context.Request.Form("ImgC3").ToString())
                    Dim height As Integer = Integer.Parse(_context.Request.Form("ImgC4").ToString())

                    Dim btx As Integer = width - imgLeft
                    Dim bty As Integer = height - imgtop

                    ' NOTE: We heve to load the image as new bitmap otherwise GDI+ may produce 
                    ' Strang graphic color errors especially with gifs. This is due to the fact the
                    ' If we would use a Gif the color range of the result of the new file is dithered 
                    ' with the color palette of the source file (The edited one) which is not what we want
                    '
                    Dim imgtmp As New Bitmap(FileName, False)
                    Dim rect As New Rectangle(imgLeft, imgtop, width, height)
                    Dim img As Image = Image.FromFile(FileName)
                    '  Set the target bitmap correctly
                    Dim imgOrig As New Bitmap(img, New Size(btx, bty))
                    img.Dispose()

                    '  Draw the cropped part of the orignal image to the target
                    Dim imgCanvas As Graphics = Graphics.FromImage(imgOrig)
                    Dim bounds As New Rectangle(0, 0, width - imgLeft, height - imgtop)

                    imgCanvas.DrawImage(imgtmp, bounds, rect.X, rect.Y, btx, bty, GraphicsUnit.Pixel)
                    imgtmp.Dispose()
                    imgOrig.Save(FileName_Temp)

                    imgCanvas.Dispose()
                    imgOrig.Dispose()

                    ip = Ip_temp
                Catch

                End Try

                _context.Response.Redirect(_context.Request.RawUrl.Replace("?", "?e=true&"))

            ElseIf (_context.Request.Form("greyscale") IsNot Nothing) Then
                ' Each output channel becomes the average of the source red, green and blue
                ' values, so (90,150,210) becomes (150,150,150). The rest of the matrix keeps its
                ' defaults, so alpha passes through unchanged. The image is drawn onto itself
                ' through the colour matrix.
                Dim img As Image = Image.FromFile(FileName)
                Dim imgOrig As New Bitmap(img, New Size(img.Width, img.Height))
                img.Dispose()

                Dim imgCanvas As Graphics = Graphics.FromImage(imgOrig)
                Dim src As New Rectangle(0, 0, imgOrig.Width, imgOrig.Height)

                Dim cMatrix As New ColorMatrix()

                cMatrix(0, 0) = 0.3333333F
                cMatrix(0, 1) = 0.3333333F
                cMatrix(0, 2) = 0.3333333F

                cMatrix(1, 0) = 0.3333333F
                cMatrix(1, 1) = 0.3333333F
                cMatrix(1, 2) = 0.3333333F

                cMatrix(2, 0) = 0.3333333F
                cMatrix(2, 1) = 0.3333333F
                cMatrix(2, 2) = 0.3333333F

                Dim ia As New ImageAttributes()
                ia.SetColorMatrix(cMatrix)

                imgCanvas.DrawImage(imgOrig, src, 0, 0, imgOrig.Width, imgOrig.Height, GraphicsUnit.Pixel, ia)

                imgCanvas.Dispose()
                imgOrig.Save(FileName_Temp)
                imgOrig.Dispose()

                _context.Response.Redirect(_context.Request.RawUrl.Replace("?", "?e=true&"))

            ElseIf _context.Request.Form("brightnesspos") IsNot Nothing OrElse _context.Request.Form("brightnessneg") IsNot Nothing Then
                ' Adds 20, or subtracts it for the minus button, from every channel and clamps the
                ' result to 0 to 255: a red of 245 becomes 255. The three-argument FromArgb gives
                ' every pixel full alpha.
                Dim imgOrig As Image = Image.FromFile(FileName)

                Dim btMax As New Bitmap(imgOrig, New Size(imgOrig.Width, imgOrig.Height))
                imgOrig.Dispose()
                Dim value As Integer = 20

                If _context.Request.Form("brightnessneg") IsNot Nothing Then
                    value = -20
                End If

                For y As Integer = 0 To btMax.Height - 1
                    For x As Integer = 0 To btMax.Width - 1
                        Dim R, G, B As Integer
                        Dim col As Color = btMax.GetPixel(x, y)

                        If col.R + value > 255 Then
                            R = 255
                        ElseIf col.R + value < 0 Then
                            R = 0
                        Else
                            R = col.R + value
                        End If

                        If col.G + value > 255 Then
                            G = 255
                        ElseIf col.G + value < 0 Then
                            G = 0
                        Else
                            G = col.G + value
                        End If

                        If col.B + value > 255 Then
                            B = 255
                        ElseIf col.B + value < 0 Then
                            B = 0
                        Else
                            B = col.B + value
                        End If
                        btMax.SetPixel(x, y, Color.[FromArgb](R, G, B))
                    Next
                Next

                btMax.Save(FileName_Temp)
                btMax.Dispose()

                _context.Response.Redirect(_context.Request.RawUrl.Replace("?", "?e=true&"))

            ElseIf (_context.Request.Form("blur") IsNot Nothing) Then
                ' Each pixel becomes the average of itself and its four direct neighbours, for
                ' example (10+20+30+40+50)/5 = 30. A 3-pixel border is skipped. Reading from
                ' imgOrig and writing to imgOut keeps pixels that were already blurred out of the
                ' sums.
                Dim img As Image = Image.FromFile(FileName)
                Dim imgOrig As New Bitmap(img, New Size(img.Width, img.Height))
                img.Dispose()
                ' The kernel reads the unchanged image and writes into a copy.
                Dim imgOut As New Bitmap(imgOrig)

                For y As Integer = 3 To imgOrig.Height - 4
                    For x As Integer = 3 To imgOrig.Width - 4
                        Dim R, G, B As Integer

                        R = CInt(imgOrig.GetPixel(x, y - 1).R) + imgOrig.GetPixel(x, y + 1).R
                        R += imgOrig.GetPixel(x, y).R
                        R += imgOrig.GetPixel(x + 1, y).R
                        R += imgOrig.GetPixel(x - 1, y).R
                        R \= 5

                        G = CInt(imgOrig.GetPixel(x, y - 1).G) + imgOrig.GetPixel(x, y + 1).G
                        G += imgOrig.GetPixel(x, y).G
                        G += imgOrig.GetPixel(x + 1, y).G
                        G += imgOrig.GetPixel(x - 1, y).G
                        G \= 5

                        B = CInt(imgOrig.GetPixel(x, y - 1).B) + imgOrig.GetPixel(x, y + 1).B
                        B += imgOrig.GetPixel(x, y).B
                        B += imgOrig.GetPixel(x + 1, y).B
                        B += imgOrig.GetPixel(x - 1, y).B
                        B \= 5

                        imgOut.SetPixel(x, y, Color.[FromArgb](R, G, B))
                        
                    Next
                Next

                imgOut.Save(FileName_Temp)
                imgOut.Dispose()
                imgOrig.Dispose()

                _context.Response.Redirect(_context.Request.RawUrl.Replace("?", "?e=true&"))

            ElseIf (_context.Request.Form("sharpen") IsNot Nothing) Then
                Dim img As Image = Image.FromFile(FileName)
                Dim imgOrig As New Bitmap(img, New Size(img.Width, img.Height))
                img.Dispose()
                ' The kernel reads the unchanged image and writes into a copy.
                Dim imgOut As New Bitmap(imgOrig)

                ' This 3x3 kernel has a centre weight of 16, four edge weights of -2 and four
                ' corner weights of -1. The weights sum to 4, and the result is divided by 4, so a
                ' flat area keeps its value: (1600 - 1200)/4 = 100 for a uniform 100. The sums are
                ' reset after each pixel.
                Dim R As Integer = 0
                Dim G As Integer = 0
                Dim B As Integer = 0

                For y As Integer = 3 To imgOrig.Height - 4
                    For x As Integer = 3 To imgOrig.Width - 4
                        ' RED
                        R += (-1)*imgOrig.GetPixel(x - 1, y - 1).R
                        R += (-2)*imgOrig.GetPixel(x, y - 1).R
                        R += (-1)*imgOrig.GetPixel(x + 1, y - 1).R

                        R += (-2)*imgOrig.GetPixel(x - 1, y).R
                        R += (16)*imgOrig.GetPixel(x, y).R
                        R += (-2)*imgOrig.GetPixel(x + 1, y).R

                        R += (-1)*imgOrig.GetPixel(x - 1, y + 1).R
                        R += (-2)*imgOrig.GetPixel(x, y + 1).R
                        R += (-1)*imgOrig.GetPixel(x + 1, y + 1).R

                        R \= 4
                        If R > 255 Then
                            R = 255
                        End If
                        If R < 0 Then
                            R = 0
                        End If

                        ' GREEN
                        G += (-1)*imgOrig.GetPixel(x - 1, y - 1).G
                        G += (-2)*imgOrig.GetPixel(x, y - 1).G
                        G += (-1)*imgOrig.GetPixel(x + 1, y - 1).G

                        G += (-2)*imgOrig.GetPixel(x - 1, y).G
                        G += (16)*imgOrig.GetPixel(x, y).G
                        G += (-2)*imgOrig.GetPixel(x + 1, y).G

                        G += (-1)*imgOrig.GetPixel(x - 1, y + 1).G
                        G += (-2)*imgOrig.GetPixel(x, y + 1).G
                        G += (-1)*imgOrig.GetPixel(x + 1, y + 1).G

                        G \= 4
                        If G > 255 Then
                            G = 255
                        End If
                        If G < 0 Then
                            G = 0
                        End If

                        ' BLUE
                        B += (-1)*imgOrig.GetPixel(x - 1, y - 1).B
                        B += (-2)*imgOrig.GetPixel(x, y - 1).B
                        B += (-1)*imgOrig.GetPixel(x + 1, y - 1).B

                        B += (-2)*imgOrig.GetPixel(x - 1, y).B
                        B += (16)*imgOrig.GetPixel(x, y).B
                        B += (-2)*imgOrig.GetPixel(x + 1, y).B

                        B += (-1)*imgOrig.GetPixel(x - 1, y + 1).B
                        B += (-2)*imgOrig.GetPixel(x, y + 1).B
                        B += (-1)*imgOrig.GetPixel(x + 1, y + 1).B

                        B \= 4
                        If B > 255 Then
                            B = 255
                        End If
                        If B < 0 Then
                            B = 0
                        End If

                        imgOut.SetPixel(x, y, Color.[FromArgb](R, G, B))
                        R = 0
                        G = 0
                        B = 0
                    Next
                Next

                imgOut.Save(FileName_Temp)
                imgOut.Dispose()
                imgOrig.Dispose()

                _context.Response.Redirect(_context.Request.RawUrl.Replace("?", "?e=true&"))
            End If
        End If


        ' The action carries ip, which points at the temporary copy once one exists, so the next
        ' effect or save works on the latest result.
        _context.Response.Write("<form method=""POST"" action=""" + _context.Request.Path + "?mode=edit&Id=" + _context.Request.QueryString("Id") + "&ip=" + HttpUtility.HtmlAttributeEncode(ip) + """>" + vbLf)
        _context.Response.Write("<table width=""100%"" height=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">" + vbLf)
        _context.Response.Write("	<tr>" + vbLf)
        _context.Response.Write("		<td valign=""top"">" + "<iframe id=""edit"" style=""border: 0px;"" src=""" + _formName + "?mode=editpreview&Id=" + _context.Request.QueryString("Id") + "&ip=" + HttpUtility.HtmlAttributeEncode(ip) + """ width=""100%"" height=""100%"" scrolling=""yes""></iframe>" + "</td>")
        _context.Response.Write("		<td valign=""top"" width=""190"" style=""padding-left: 5px; padding-right: 5px;"">")

        _context.Response.Write("<fieldset><LEGEND>" + effectScale + ":</LEGEND>")
        ' With keep proportions checked, typing a width sets the height to the original height
        ' divided by the original width over the new width. For example, 400x300 with a new width
        ' of 200 gives a height of 150. The fraction is cut off at the decimal point.
        _context.Response.Write("<input type=""text"" name=""ImgWidth"" id=""ImgWidth"" onkeyup=""var c=document.getElementById('ImgHeight'); var kp=document.getElementById('KeepProp').checked; if(kp==true){c.value = (''+(parseInt(" & imgHeight & ") / (parseInt(" & imgWidth & ")/parseInt(this.value)))).split('.')[0]; }"" style=""text-align: right; width: 45px;"" value=""" & imgWidth & """>x")
        _context.Response.Write("<input type=""text"" name=""ImgHeight"" id=""ImgHeight"" onkeyup=""var c=document.getElementById('ImgWidth'); var kp=document.getElementById('KeepProp').checked; if(kp==true){c.value = (''+(parseInt(" & imgWidth & ") / (parseInt(" & imgHeight & ")/parseInt(this.value)))).split('.')[0]; }"" style=""text-align: right; width: 45px;"" value=""" & imgHeight & """>px")
        _context.Response.Write("<br/><input type=""checkbox"" id=""KeepProp""><label for=""KeepProp"">" + effectKeepProportions + "</label>")
        _context.Response.Write("<br/><input type=""submit"" name=""scale"" value=""" + effectScale + """>")
        _context.Response.Write("</fieldset>")

        _context.Response.Write("<fieldset><LEGEND>" + effectRotate + ":</LEGEND>")
        _context.Response.Write("<select name=""RotateDegrees"">" + vbLf)
        _context.Response.Write("<option value=""90"">90</option>" + vbLf)
        _context.Response.Write("<option value=""180"">180</option>" + vbLf)
        _context.Response.Write("<option value=""270"">270</option>" + vbLf)
        _context.Response.Write("</select>" + vbLf)
        _context.Response.Write("<input type=""submit"" name=""rotate"" value=""" + effectRotate + """>")
        _context.Response.Write("</fieldset>")

        _context.Response.Write("<fieldset><LEGEND>" + effectCrop + ":</LEGEND>")
        ' The crop fields are driven by script in the editing frame, window.frames[0]. The hidden
        ' ImgC1 to ImgC4 fields are filled there, and ImgC3 and ImgC4 are read by the crop branch
        ' above.
        _context.Response.Write("<input type=""checkbox"" id=""DoCrop"" onclick=""window.frames[0].setCrop();""><label for=""DoCrop"">" + effectSelect + "</label>")
        _context.Response.Write("<div id=""cropsize"" style=""display: none;"">")
        _context.Response.Write("<table border=""0"" cellpadding=""0"" cellspacing=""0"">")
        _context.Response.Write(vbLf + vbTab + "<tr><td align=""right"">" + _translator.GetString("Width") + ":</td><td><input type=""text"" name=""ImgC5"" value="""" onkeyup=""window.frames[0].updateCrop();"" style=""text-align: right; width: 45px;"">px</td></tr>")
        _context.Response.Write(vbLf + vbTab + "<tr><td align=""right"">" + _translator.GetString("Height") + ":</td><td><input type=""text"" name=""ImgC6"" value="""" onkeyup=""window.frames[0].updateCrop();"" style=""text-align: right; width: 45px;"">px</td></tr>")
        _context.Response.Write(vbLf + vbTab + "<tr><td align=""right"">" + _translator.GetString("Left") + ":</td><td><input type=""text"" name=""ImgC7"" value="""" onkeyup=""window.frames[0].updateCrop();"" style=""text-align: right; width: 45px;"">px</td></tr>")
        _context.Response.Write(vbLf + vbTab + "<tr><td align=""right"">" + _translator.GetString("Top") + ":</td><td><input type=""text"" name=""ImgC8"" value="""" onkeyup=""window.frames[0].updateCrop();"" style=""text-align: right; width: 45px;"">px</td></tr></table>")
        _context.Response.Write("<input type=""hidden"" name=""ImgC1"" value="""" style=""text-align: right; width: 45px;"">")
        _context.Response.Write("<input type=""hidden"" name=""ImgC2"" value="""" style=""text-align: right; width: 45px;"">")
        _context.Response.Write("<input type=""hidden"" name=""ImgC3"" value="""" style=""text-align: right; width: 45px;"">")
        _context.Response.Write("<input type=""hidden"" name=""ImgC4"" value="""" style=""text-align: right; width: 45px;"">")
        _context.Response.Write("</div>")
        _context.Response.Write("<input type=""submit"" name=""CropImg"" disabled value=""" + effectCrop + """>")
        _context.Response.Write("</fieldset>")

        _context.Response.Write("<fieldset><LEGEND>" + effectGreyscale + ":</LEGEND>")
        _context.Response.Write("<input type=""submit"" name=""greyscale"" value=""" + effectGreyscale + """>")
        _context.Response.Write("</fieldset>")

        _context.Response.Write("<fieldset><LEGEND>" + effectBrightness + ":</LEGEND>")
        _context.Response.Write("<input type=""submit"" name=""brightnesspos"" value="" + "">")
        _context.Response.Write("<input type=""submit"" name=""brightnessneg"" value="" - "">")
        _context.Response.Write("</fieldset>")

        _context.Response.Write("<fieldset><LEGEND>" + effectBlur + ":</LEGEND>")
        _context.Response.Write("<input type=""submit"" name=""blur"" value=""" + effectBlur + """>")
        _context.Response.Write("<input type=""submit"" name=""sharpen"" value=""" + effectSharpen + """>")
        _context.Response.Write("</fieldset>")


        _context.Response.Write("</td>")

        _context.Response.Write("	</tr>" + vbLf)
        _context.Response.Write("	<tr>" + vbLf)
        _context.Response.Write("		<td colspan=""2"" valign=""bottom"" align=""right"" style=""padding-right: 5px; padding-bottom: 5px;"">")

        _context.Response.Write("<input type=""submit"" name=""Cancle"" value=""" + _translator.GetString("Cancel") + """ />")
        ' Save is enabled only when a temporary copy exists, because until then there is nothing
        ' to write over the original.
        _context.Response.Write("<input type=""submit"" name=""Save"" value=""" + effectSave + """ " + If(File.Exists(FileName.Replace(_tempExtension, "") + _tempExtension), "", "disabled") + " />")
        ' The prompt is prefilled with the original name, without the temporary extension.
        ' Cancelling the prompt stops the submit. Otherwise the chosen name travels in the hidden
        ' "sfn" field.
        _context.Response.Write("<input type=""submit"" name=""SaveAs"" onClick=""var obj=document.getElementById('sfn'); var val=prompt('" + effectName + ":','" + RealFilename.Replace(_tempExtension, "") + "'); if(val!=null){obj.value=val;}else{return false;}"" value=""" + effectSaveAs + """ /><input type=""hidden"" name=""sfn"" id=""sfn"" value="""" />")

        _context.Response.Write("</td>")
        _context.Response.Write("	</tr>" + vbLf)
        _context.Response.Write("</table>" + vbLf)
        _context.Response.Write("</form>" + vbLf)
        WriteHtmlFoot()
    End Sub

    ''' <summary>
    ''' Renders the image being edited, with rulers, and loads the cropping script from an embedded
    ''' resource. The page is marked as already expired, and the image URL gets a new GUID each
    ''' time, so the browser always fetches the latest temporary copy.
    ''' </summary>
    Private Sub RenderEditorImageWindow()
        WriteHtmlHead()

        Dim effectsFile As New StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("MimeVex.Web.UI.Resource.ManageImage.EditorImage.js"))

        _context.Response.Write("<script language=""Javascript"">" + vbLf + effectsFile.ReadToEnd() + "</script>" + vbLf)
        _context.Response.Write("<body dir=""" + _translator.GetString("dir") + """ marginheight=""0"" topmargin=""0"" marginwidth=""0"" leftmargin=""0"" >" + vbLf)


        _context.Response.Expires = -10
        _context.Response.ExpiresAbsolute = System.DateTime.Now.AddDays(-1)

        _context.Response.Write("<div id=""leftright"" style=""width:20px; position:absolute; left:0px; top:0px; height:100%; border-top: 1px solid #000000; z-index:99;""></div>")
        _context.Response.Write("<div id=""topdown"" style=""height:25px; position:absolute; left:0px; top:0px; width:100%; border-left: 1px solid #000000; z-index:100;""></div>")
        _context.Response.Write("<div id=""croppreview"" style=""position: absolute; visibility:hidden; top:0px; left: 0px; heigth:100px; width:100px; border: 1px #00FF00 dotted; "" ></div>")

        _context.Response.Write("<script language=""Javascript"">" + vbLf)
        _context.Response.Write("</script>" + vbLf)


        _context.Response.Write("<table width=""100%"" height=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">" + vbLf)
        _context.Response.Write("	<tr>" + vbLf)
        _context.Response.Write("		<td colspan=""2"">" + "<img src=""" + _context.Request.Path + "?getfile=scale_top.gif"" border=""0"" />" + "</td>")
        _context.Response.Write("	</tr>" + vbLf)
        _context.Response.Write("	<tr>" + vbLf)
        _context.Response.Write("		<td width=""20"" style=""width: 20px"">" + "<img width=""20"" src=""" + _context.Request.Path + "?getfile=scale_left.gif""" & """ border=""0"" />" + "</td>")
        _context.Response.Write("		<td valign=""top"" width=""" + If(_context.Request.Browser.Browser.IndexOf("IE") > -1, "100%", "*") + """ background=""" + _context.Request.Path + "?getfile=trans_bg.gif"">")
        _context.Response.Write("<img id=""EditImg"" src=""" + HttpUtility.HtmlAttributeEncode(_context.Request.QueryString("ip")) + "?trick_cache=" + Guid.NewGuid().ToString() + """ onmousedown=""setCoordinates(this, event);"" GALLERYIMG=""no"" />")

        ' On the first load the frame reloads itself once with "r=true". That reload forces the
        ' image to be fetched again after an effect has rewritten the temporary file.
        If _context.Request.QueryString("r") Is Nothing Then
            _context.Response.Write("<script language=""javascript"">" + vbLf + "document.location=location.href.replace('?','?r=true&');" + vbLf + "</script>")
        End If

        _context.Response.Write("</td>")
        _context.Response.Write("	</tr>" + vbLf)
        _context.Response.Write("</table>")


        WriteHtmlFoot()
    End Sub

    ''' <summary>
    ''' Runs only when the dialog values gave no culture. A "language" cookie wins and has its
    ''' expiry pushed out by a year. Otherwise the browser's first preferred language is used and
    ''' stored in a new cookie. An unusable value is later replaced by the default in
    ''' GetTranslation.
    ''' </summary>
    Private Sub SetCulture()
        If (_currentCultureKey Is Nothing) Then
            ' Read cookie
            Dim cltCookie As HttpCookie = _context.Request.Cookies("language")

            If (cltCookie IsNot Nothing) Then
                _currentCultureKey = cltCookie.Value

                ' Refresh cookie
                cltCookie.Expires = DateTime.Now.AddMonths(12)
                _context.Response.Cookies.Add(cltCookie)
            Else
                ' Read browser setting
                If _context.Request.UserLanguages IsNot Nothing Then
                    _currentCultureKey = _context.Request.UserLanguages(0)

                    cltCookie = New HttpCookie("language", _currentCultureKey)
                    cltCookie.Expires = DateTime.Now.AddMonths(12)
                    _context.Response.Cookies.Add(cltCookie)
                End If
            End If
        End If
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Renders the files frame. On the web tab it lists folders and files, as a table or as
    ''' thumbnails according to the view. On the upload tab it shows the instructions built in
    ''' LoadSettings.
    ''' </summary>
    Private Sub RenderBrowseWindow()
        WriteHtmlHead()

        If (_context.Request.QueryString("upload") Is Nothing) Then
            _context.Response.Write("<script language=""JavaScript"">" + vbLf)
            _context.Response.Write("var last = null" + vbLf)
            ' Row ids are "r" plus the row index and link ids are "l" plus the same index, so
            ' replacing "r" with "l" finds a row's link. Only the last highlighted row is
            ' remembered and reset.
            _context.Response.Write("function highlite(obj)" + vbLf)
            _context.Response.Write("{" + vbLf)
            _context.Response.Write("	if(last!=null)" + vbLf)
            _context.Response.Write("	{" + vbLf)
            _context.Response.Write("		last.style.background = '';" + vbLf)
            _context.Response.Write("		last.style.color = '#000000';" + vbLf)
            _context.Response.Write("     lastlink = document.getElementById(last.id.replace('r','l'));" + vbLf)
            _context.Response.Write("		if(lastlink!=null)" + vbLf)
            _context.Response.Write("		{" + vbLf)
            _context.Response.Write("			lastlink.style.color = '#000000';" + vbLf)
            _context.Response.Write("		}" + vbLf)
            _context.Response.Write("	}" + vbLf)
            _context.Response.Write(" obj.style.background = '" + _highColor + "';" + vbLf)
            _context.Response.Write("	obj.style.color = '#FFFFFF';" + vbLf)
            _context.Response.Write(" objlink = document.getElementById(obj.id.replace('r','l'));" + vbLf)
            _context.Response.Write("	if(objlink!=null)" + vbLf)
            _context.Response.Write("	{" + vbLf)
            _context.Response.Write("		objlink.style.color = '#FFFFFF';" + vbLf)
            _context.Response.Write("	}" + vbLf)
            _context.Response.Write(" last = obj;" + vbLf)
            _context.Response.Write("}" + vbLf)
            _context.Response.Write("</script>" + vbLf)
            _context.Response.Write("<body dir=""" + GetTranslation("dir") + """ onKeyPress=""gotoChar()"">" + vbLf)

            Dim vd As String
            vd = "List"

            If (_context.Request.Cookies("UplDlgView") IsNot Nothing) Then
                vd = _context.Request.Cookies("UplDlgView").Value()
            End If

            ' A view chosen in the query overrides the cookie and is stored for the main window's
            ' view selector. The cookie has no expiry, so it lasts only as long as the browser
            ' session.
            If (_context.Request.QueryString("view") IsNot Nothing) Then
                Dim cltCookie As New HttpCookie("UplDlgView", _context.Request.QueryString("view"))

                _context.Response.Cookies.Add(cltCookie)
                vd = _context.Request.QueryString("view")
            End If

            Dim baseRelativeUploadDirectory As String = Nothing
            Dim uploadDirectory As String = _uploadDirectory

            If (_useDatasource) Then
                uploadDirectory = If((_context.Request.QueryString("dir") IsNot Nothing), _context.Request.QueryString("dir"), "/")
            Else
                If ((_context.Request.QueryString("dir") IsNot Nothing) AndAlso (_context.Request.QueryString("dir").Length > 0)) Then
                    ' The leading slash of "dir" is dropped before combining it with the mapped
                    ' upload directory. A folder that resolves outside that directory ends the
                    ' page empty.
                    Dim pathToAppend As String = (_context.Request.QueryString("dir")).Substring(1).Replace("/"c, Path.DirectorySeparatorChar)

                    uploadDirectory = IO.Path.Combine(_uploadDirectory, pathToAppend)
                    If (Not IsInsideUploadDirectory(uploadDirectory)) Then
                        WriteHtmlFoot()
                        Return
                    End If
                End If

                If Not _virtualDirectory Is Nothing Then
                    ' virtual = Test/tmp_uploads/   , virtualFolder = Test
                    ' /tmp_uploads/ or  =  test.jpg   
                    baseRelativeUploadDirectory = _virtualDirectory.Replace("//", "/")
                    If baseRelativeUploadDirectory.Substring(baseRelativeUploadDirectory.Length - 1) <> "/" Then
                        baseRelativeUploadDirectory += "/"
                    End If

                    Dim tempDir As String = _context.Request.QueryString("dir")
                    If (tempDir IsNot Nothing AndAlso tempDir.Length > 0) Then
                        ' tempDir = /tmp_uploads/
                        If tempDir.Substring(tempDir.Length - 1) <> "/" Then
                            tempDir += "/"
                        End If

                        If (tempDir.Substring(0, 1) = "/") Then
                            tempDir = tempDir.Substring(1)
                        End If
                    End If

                    ' Builds the virtual folder used in the listed paths. With virtual "/up" and
                    ' dir "/sub", the base becomes "/up/", tempDir becomes "sub/", and the result
                    ' is "/up/sub/". If tempDir already contains the base, it is used as it is.
                    baseRelativeUploadDirectory = If(tempDir Is Nothing, baseRelativeUploadDirectory, If(tempDir.IndexOf(baseRelativeUploadDirectory) = -1, baseRelativeUploadDirectory + tempDir, tempDir))
                End If
            End If

            ' In datasource mode, or when the upload directory could not be mapped, the raw "dir"
            ' value serves as the path prefix.
            If (baseRelativeUploadDirectory Is Nothing) Then
                baseRelativeUploadDirectory = _context.Request.QueryString("dir")
            End If

            ' Each allowed type becomes a search pattern such as "*.jpg" for GetFilesFromDir.
            Dim ep(_fileTypesArray.Length - 1) As String

            Dim exp As Integer
            For exp = 0 To _fileTypesArray.Length - 1
                ep(exp) = "*." + _fileTypesArray(exp).ToLower()
            Next

            Dim imgOnServer As System.Data.DataTable = GetFilesFromDir(uploadDirectory, ep)
            If (vd = "List") Then
                _context.Response.Write("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""2"">")

                ' Render the two possible modes
                '
                ' MODE 1: Image List
                '
                Dim letter As String = ""
                Dim i As Integer
                For i = 0 To imgOnServer.Rows.Count - 1

                    Dim path As String
                    If Not baseRelativeUploadDirectory Is Nothing Then
                        ' Slashes doubled by the join are collapsed, so "/up/sub/" plus "/" plus
                        ' "a.jpg" becomes "/up/sub/a.jpg". Without a virtual base, the physical
                        ' path is used with forward slashes.
                        path = ((baseRelativeUploadDirectory + "/" + imgOnServer.Rows(i)("Name").ToString())).Replace("//", "/").Replace("//", "/")
                    Else
                        path = IO.Path.Combine(uploadDirectory, imgOnServer.Rows(i)("Name").ToString()).Replace("\", "/")
                    End If

                    If (imgOnServer.Rows(i)("Type").ToString() = "DIRECTORY") Then
                        ' The folder value must match the option values in the folder dropdown:
                        ' "/sub" plus "x" gives "/sub/x/". A double-click then selects that option
                        ' and reloads the listing.
                        Dim folderPath As String = (If(_context.Request.QueryString("dir") is Nothing, "" , _context.Request.QueryString("dir")) + "/" + imgOnServer.Rows(i)("Name").ToString() + "/").Replace("//", "/").Replace("//", "/")

                        _context.Response.Write("<tr id=""r" + i.ToString() + """ " + _
                            "OnMouseOver=""this.style.cursor='hand'; window.status='" + DirectCast(imgOnServer.Rows(i)("Name"), String) + "'; return true;"" OnMouseOut=""window.status=''; return true;"" " + _
                            "OnClick=""highlite(this); parent.selectImage('" + path + "');window.status=''; return true;"" " + _
                            "onDblClick=""highlite(this); parent.selectFolder('" + folderPath + "')"">" + vbLf + vbTab + "<td height=""18"" width=""18"" valign=""top""><a href=""javascript://""><img src=""" + _context.Request.Path  + "?getfile=" + DirectCast(imgOnServer.Rows(i)("Type"), String).ToLower() + """ width=""16"" border=""0"" height=""16"" GALLERYIMG=""no"" /></a></td>" + vbLf + vbTab + "<td><a id=""l" + i.ToString() + """ href=""javascript://"" style=""color: #000; text-decoration: none;"" OnMouseOver=""window.status='" + DirectCast(imgOnServer.Rows(i)("Name"), String) + "'; return true;"">" + DirectCast(imgOnServer.Rows(i)("Name"), String) + "</a></td>" + vbLf + "</tr>" + vbLf)

                    Else
                        _context.Response.Write("<tr id=""r" + i.ToString() + """ " + _
                            "OnClick=""highlite(this); parent.selectImage('" + path + "'); window.status=''; return true;"" OnMouseOver=""this.style.cursor='hand'; window.status='" + DirectCast(imgOnServer.Rows(i)("Name"), String) + "'; return true;"" OnMouseOut=""window.status=''; return true;"">" + vbLf + vbTab + "<td height=""18"" width=""18"" valign=""top""><a href=""javascript://""><img src=""" + _context.Request.Path  + "?getfile=" + DirectCast(imgOnServer.Rows(i)("Type"), String).ToLower() + """ width=""16"" border=""0"" height=""16"" GALLERYIMG=""no"" /></a></td>" + vbLf + vbTab + "<td>" + If(DirectCast(imgOnServer.Rows(i)("Name"), String).Substring(0, 1) <> letter, "<a name=""" + letter + """></a>", "") + "<a id=""l" + i.ToString() + """ href=""javascript://"" style=""color: #000; text-decoration: none;"" OnMouseOver=""window.status='" + DirectCast(imgOnServer.Rows(i)("Name"), String) + "'; return true;"" OnMouseOut=""window.status=''; return true;"">" + DirectCast(imgOnServer.Rows(i)("Name"), String) + "</a></td>" + vbLf + "</tr>" + vbLf)

                        ' Anchors placed where the first character of a name changes give gotoChar
                        ' targets to jump to.
                        If (DirectCast(imgOnServer.Rows(i)("Name"), String).Substring(0, 1) <> letter) Then
                            letter = DirectCast(imgOnServer.Rows(i)("Name"), String).Substring(0, 1)
                        End If
                    End If
                Next

                _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                _context.Response.Write("function gotoChar(){" + vbLf)
                ' Turns the pressed key code into a character through a hex escape, so 65 becomes
                ' "%41" and then "A". The page then jumps to the anchor with that name.
                _context.Response.Write(" var KeyChar = new Number(window.event.keyCode);" + vbLf)
                _context.Response.Write(" var sentString = '';" + vbLf)
                _context.Response.Write(" sentString = sentString+unescape('%' + KeyChar.toString(16));" + vbLf)
                _context.Response.Write(" var loc = document.location.toString();" + vbLf)
                _context.Response.Write(" document.location.href = loc.split('#')[0] + '#' + sentString;" + vbLf)
                _context.Response.Write("}" + vbLf)
                _context.Response.Write("</script>" + vbLf)

            Else
                ' Each file becomes a client-side array entry: path, name, thumbnail width and
                ' height, type, and for folders a folder path. drawIcons builds the grid from
                ' these entries in the browser.
                _context.Response.Write("<div id=""fileicons""></div>" + vbLf)
                _context.Response.Write("<script language=""JavaScript"">" + vbLf)
                _context.Response.Write("var files = new Array();" + vbLf)

                Dim cntIcons As Integer = 0
                Dim x As Integer
                For x = 0 To imgOnServer.Rows.Count - 1

                    Dim pathname As String

                    pathname = baseRelativeUploadDirectory + imgOnServer.Rows(x)("Name").ToString()

                    ' Directories get a fixed size of 94 and the type "directorybig". drawIcons
                    ' uses that type to draw the large folder icon and to add the double-click
                    ' folder navigation.
                    If (imgOnServer.Rows(x)("Type").ToString() = "DIRECTORY") Then
                        Dim dir As String = ("/" + _context.Request.QueryString("dir") + "/" + imgOnServer.Rows(x)("Name").ToString() + "/").Replace("//", "/").Replace("//","/")
                        ' We do not add the Height and Width  so we can identify that is a directory
                        '
                        _context.Response.Write(vbTab + "files[" + cntIcons.ToString() + "] = new Array('" + pathname + "','" + DirectCast(imgOnServer.Rows(x)("Name"), String) + "','94','94','" + DirectCast(imgOnServer.Rows(x)("Type"), String).ToLower() + "big', '" + dir + "');" + vbLf)

                        cntIcons += 1

                    ElseIf (DirectCast(imgOnServer.Rows(x)("Type"), String).ToLower() = "gif" OrElse DirectCast(imgOnServer.Rows(x)("Type"), String).ToLower() = "jpg" OrElse DirectCast(imgOnServer.Rows(x)("Type"), String).ToLower() = "png") Then

                        _context.Response.Write(vbTab + "files[" + cntIcons.ToString() + "] = new Array('" + pathname + "','" + DirectCast(imgOnServer.Rows(x)("Name"), String) + "','" + imgOnServer.Rows(x)("Width").ToString() + "','" + imgOnServer.Rows(x)("Height").ToString() + "','" + DirectCast(imgOnServer.Rows(x)("Type"), String).ToLower() + "');" + vbLf)

                        cntIcons += 1
                    Else
                        ' Other files are drawn as 16-pixel type icons, served through the getfile
                        ' resource names.
                        _context.Response.Write(vbTab + "files[" + cntIcons.ToString() + "] = new Array('" + pathname + "','" + DirectCast(imgOnServer.Rows(x)("Name"), String) + "','16','16','" + DirectCast(imgOnServer.Rows(x)("Type"), String).ToLower() + "');" + vbLf)

                        cntIcons += 1
                    End If
                Next
           


                _context.Response.Write(vbLf + "function drawIcons(){" + vbLf)
                _context.Response.Write(vbTab + "var str = '';" + vbLf)
                _context.Response.Write(vbTab + "var w = ((document.body.clientWidth) ? document.body.clientWidth : window.innerWidth);" + vbLf)
                ' Each cell is 110 pixels wide, so the number of columns is the frame width
                ' divided by 110, rounded down. With fewer files than columns, the table is only
                ' as wide as the files need.
                _context.Response.Write(vbTab + "var max = parseInt((''+(w/110)).split('.')[0]);" + vbLf)
                _context.Response.Write(vbTab + "str += ('<table cellspacing=""0"" cellpadding=""3"" width=""' + (( max>files.length ) ? (files.length*110) : (max*110)) + '""><tr>');" + vbLf)
                _context.Response.Write(vbTab + "var cnt = 0;" + vbLf)

                _context.Response.Write(vbTab + "for(i=0; i<files.length; i++)")
                _context.Response.Write(vbTab + "{" + vbLf)
                _context.Response.Write(vbTab + vbTab + "cnt++;" + vbLf)
                _context.Response.Write(vbTab + vbTab + "var filename = files[i][1];" + vbLf)
                _context.Response.Write(vbTab + vbTab + "var ext = files[i][4];" + vbLf)
                _context.Response.Write(vbTab + vbTab + "if(ext==null){" + vbLf)
                _context.Response.Write(vbTab + vbTab + vbTab + "var ext = filename.substring(filename.lastIndexOf('.')+1).toLowerCase();" + vbLf)
                _context.Response.Write(vbTab + vbTab + "}" + vbLf)
                _context.Response.Write(vbTab + vbTab + "if(filename.length>14)" + vbLf)
                _context.Response.Write(vbTab + vbTab + "{" + vbLf)
                _context.Response.Write(vbTab + vbTab + vbTab + "filename = filename.substring(0,11) + '...';" + vbLf)
                _context.Response.Write(vbTab + vbTab + "}" + vbLf)
                _context.Response.Write(vbTab + vbTab + "if(ext=='jpg' || ext=='gif' || ext=='png')" + vbLf)
                _context.Response.Write(vbTab + vbTab + "{" + vbLf)
                _context.Response.Write(vbTab + vbTab + vbTab + "var iw = files[i][2];" + vbLf)
                _context.Response.Write(vbTab + vbTab + vbTab + "var ih = files[i][3];" + vbLf)
                ' The hspace and vspace values centre each thumbnail inside a 100-pixel box, using
                ' half the unused width and height.
                _context.Response.Write(vbTab + vbTab + vbTab + "str +=('<td width=""110"" Title=""' + files[i][1] + '"" OnMouseOver=""this.style.cursor=\'hand\'"" OnClick=""highlite(this); parent.selectImage(\'' + files[i][0] + '\')"" valign=""top"" align=""center""><div style=""clear: both; vertical-align: middle; width:104px; height:105px; border: 1px #c0c0c0 solid; padding: 1px;""><img src=""' + files[i][0] + '"" width=""' + files[i][2] + '"" hspace=""' + ((100-parseInt(files[i][2]))/2) + '"" vspace=""' + ((100-parseInt(files[i][3]))/2) + '"" height=""' + files[i][3] + '"" border=""0""></div>' + filename + '</td>');" + vbLf)
                _context.Response.Write(vbTab + vbTab + "}" + vbLf)
                _context.Response.Write(vbTab + vbTab + "else if(ext=='directorybig')" + vbLf)
                _context.Response.Write(vbTab + vbTab + "{" + vbLf)
                _context.Response.Write(vbTab + vbTab + vbTab + "str +=('<td width=""110"" Title=""' + files[i][1] + '"" OnMouseOver=""this.style.cursor=\'hand\'""  OnClick=""highlite(this); parent.selectImage(\'' + files[i][0] + '\')"" onDblClick=""highlite(this); parent.selectFolder(\'' + files[i][5] + '\')"" valign=""top"" align=""center""><div style=""clear: both; vertical-align: middle; width:104px; height:105px; border: 1px #c0c0c0 solid; padding: 1px;""><img src=""" + _context.Request.Path + "?getfile=directorybig" + """ width=""' + files[i][2] + '"" hspace=""' + ((100-parseInt(files[i][2]))/2) + '"" vspace=""' + ((100-parseInt(files[i][3]))/2) + '"" height=""' + files[i][3] + '"" border=""0"" GALLERYIMG=""no"" /></div>' + filename + '</td>');" + vbLf)
                _context.Response.Write(vbTab + vbTab + "}" + vbLf)
                _context.Response.Write(vbTab + vbTab + "else" + vbLf)
                _context.Response.Write(vbTab + vbTab + "{" + vbLf)
                _context.Response.Write(vbTab + vbTab + vbTab + "str +=('<td width=""110"" Title=""' + files[i][1] + '"" OnMouseOver=""this.style.cursor=\'hand\'"" OnClick=""highlite(this); parent.selectImage(\'' + files[i][0] + '\')"" valign=""top"" align=""center""><div style=""clear: both; vertical-align: middle; width:104px; height:105px; border: 1px #c0c0c0 solid; padding: 1px;""><img src=""" + _context.Request.Path + "?getfile=' + ext + '"" width=""' + files[i][2] + '"" hspace=""' + ((100-parseInt(files[i][2]))/2) + '"" vspace=""' + ((100-parseInt(files[i][3]))/2) + '"" height=""' + files[i][3] + '"" border=""0"" GALLERYIMG=""no"" /></div>' + filename + '</td>');" + vbLf)
                _context.Response.Write(vbTab + vbTab + "}" + vbLf)
                _context.Response.Write(vbTab + vbTab + "if(cnt==max)" + vbLf)
                _context.Response.Write(vbTab + vbTab + "{" + vbLf)
                _context.Response.Write(vbTab + vbTab + vbTab + "cnt = 0;" + vbLf)
                _context.Response.Write(vbTab + vbTab + vbTab + "str +=('</tr><tr>');" + vbLf)
                _context.Response.Write(vbTab + vbTab + "}" + vbLf)
                _context.Response.Write(vbTab + "}" + vbLf)
                _context.Response.Write(vbTab + "str +=('</tr></table>');" + vbLf)
                _context.Response.Write(vbTab + "document.getElementById('fileicons').innerHTML = '';" + vbLf)
                _context.Response.Write(vbTab + "document.getElementById('fileicons').innerHTML = str;" + vbLf + "}" + vbLf + "drawIcons();" + vbLf)
                ' Drawing again on resize recomputes the column count, so the grid follows the
                ' frame width.
                _context.Response.Write("document.body.onresize = drawIcons;" + vbLf)
                _context.Response.Write("</script>" + vbLf)
            End If
        Else
            ' The upload tab's file frame holds only the instruction text. The actual file input
            ' sits in the main window's form.
            _context.Response.Write("<body dir=""" + GetTranslation("dir") + """ >" + vbLf)

            _context.Response.Write("<fieldset style=""padding: 15px;"">" + vbLf)
            _context.Response.Write("<legend ><b>" + _translator.GetString("Upload a file to the server") + "</b></legend>" + vbLf)
             
            _context.Response.Write("<br/>" + _uploadMsg + "<br/>")

            _context.Response.Write("</fieldset>")
        End If

        WriteHtmlFoot()
    End Sub

End Class

End Namespace

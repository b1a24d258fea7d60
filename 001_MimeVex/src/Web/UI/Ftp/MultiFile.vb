#Region "Imports"

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports System.Text
Imports System.Text.RegularExpressions

#End Region  ' Imports

Namespace Web.UI.Ftp
''' <summary>
''' Heirarchical directory functionality.
''' </summary>
Public Class MultiFile

    '========================================================================
    '   Fields
    '========================================================================

#Region "Private Fields"

    Private Const className As String = "MultiFile"
    Private ftpClient As FtpClient

    Private Const remoteDirectorySeparator As Char = "/"c

#End Region  ' Private Fields

    '========================================================================
    '   Methods
    '========================================================================

#Region "Constructors"

    ''' <summary>
    ''' Initializes the <see cref="MultiFile"></see> class.
    ''' </summary>
    ''' <param name="ftpClient">The FTP client instance that owns this directory instance.</param>
    Friend Sub New(ByVal ftpClient As FtpClient)
        Me.ftpClient = ftpClient
    End Sub

#End Region ' Constructors

#Region "Methods"

    ''' <summary>This is the asynchronous begin method, which allows end users to download the 
    ''' contents of a directory to the local file system.  When downloading, the step of 
    ''' listing and downloading the remote directory contents is performed in the background, 
    ''' as well as all downloading logic.</summary>
    ''' <param name="sourcePathName">Relative or fully qualified path to the remote directory 
    ''' to download.</param>
    ''' <param name="destinationPathName">Path to the directory on the local file system.</param>
    ''' <param name="includeSubDirectories">Indicates if the contents of subdirectories will be 
    ''' downloaded.  This is recursive.</param>
    ''' <param name="matchRegularExpression">A Regular Expression object restricting the file names 
    ''' to be downloaded.  Default is Nothing.</param>
    ''' <param name="fileFilter">An implementation of the <see cref="IFileFilter"></see> 
    ''' interface for filtering the download.  This is designed to allow download of files 
    ''' that match certain criteria (for example, all files after a certain date).</param>
    ''' <returns>Returns an object implementing <see cref="IAsyncResult"></see> which allows 
    ''' end users to track the progress of the asynchronous operation.  When this object is 
    ''' passed to EndDownload, this method waits until the operation is completed.</returns>
    ''' <exception cref="FtpException">An error occurred  during file transfer or establishing 
    ''' a data connection, or the permission was denied to access the local or remote file system
    ''' requested.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    ''' <example>
    ''' <code>
    ''' Module Module1
    ''' 
    '''     Sub Main()
    ''' 
    '''         Dim ftpClient As FtpClient
    ''' 
    '''         Using ftpClient
    '''             ' Download the "/abc" directory on the remote computer
    '''             ' to "c:\abc" on the local computer.
    '''             Console.WriteLine("Downloading...")
    '''             Dim countDownloaded As Integer = 0
    '''             AddHandler ftpClient.MultiFile.DownloadCompleted, _
    '''                 AddressOf DownloadCompleted
    '''             AddHandler ftpClient.MultiFile.FileDownloaded, _
    '''                 AddressOf FileDownloaded
    '''             ftpClient.Login()
    '''             ftpClient.MultiFile.BeginDownload("/abc", "c:\abc", True, Nothing, Nothing )
    '''             Dim result As Boolean = True
    '''             While (result)
    '''                 ' Result loop allows a message to be written to the user
    '''                 ' periodically while the upload operation is performed
    '''                 ' in the background.
    '''                 result = _
    '''                     result.AsyncWaitHandle.WaitOne(5000, True)
    '''             End While
    '''         End Using
    ''' 
    ''' End Module
    ''' </code>
    ''' </example>
    Public Function BeginDownload( _
            ByVal sourcePathName As String, _
            ByVal destinationPathName As String, _
            ByVal includeSubDirectories As Boolean, _
            ByVal matchRegularExpression As Regex, _
            ByVal fileFilter As IFileFilter _
        ) As IAsyncResult

        Return Me.BeginDownload( _
            sourcePathName, destinationPathName, _
            includeSubDirectories, _
            matchRegularExpression, _
            fileFilter, _
            Nothing _
        )

    End Function

    ''' <summary>This is the asynchronous begin method, which allows end users to download the 
    ''' contents of a directory to the local file system.  When downloading, the step of 
    ''' listing and downloading the remote directory contents is performed in the background, 
    ''' as well as all downloading logic.</summary>
    ''' <param name="sourcePathName">Relative or fully qualified path to the remote directory 
    ''' to download.</param>
    ''' <param name="destinationPathName">Path to the directory on the local file system.</param>
    ''' <param name="includeSubDirectories">Indicates if the contents of subdirectories will be 
    ''' downloaded.  This is recursive.</param>
    ''' <param name="matchRegularExpression">A Regular Expression object restricting the file names 
    ''' to be downloaded.  Default is Nothing.</param>
    ''' <param name="fileFilter">An implementation of the <see cref="IFileFilter"></see> 
    ''' interface for filtering the download.  This is designed to allow download of files 
    ''' that match certain criteria (for example, all files after a certain date).</param>
    ''' <param name="stateObject">Optional object to track <see cref="IAsyncResult"></see> 
    ''' objects.</param>
    ''' <returns>Returns an object implementing <see cref="IAsyncResult"></see> which allows 
    ''' end users to track the progress of the asynchronous operation.  When this object is 
    ''' passed to EndDownload, this method waits until the operation is completed.</returns>
    ''' <exception cref="FtpException">An error occurred  during file transfer or establishing 
    ''' a data connection, or the permission was denied to access the local or remote file system
    ''' requested.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    ''' <example>
    ''' </example>
    Public Function BeginDownload( _
            ByVal sourcePathName As String, _
            ByVal destinationPathName As String, _
            ByVal includeSubDirectories As Boolean, _
            ByVal matchRegularExpression As Regex, _
            ByVal fileFilter As IFileFilter, _
            ByVal stateObject As Object _
        ) As IAsyncResult

        Return Me.BeginDownload( _
            sourcePathName, destinationPathName, _
            includeSubDirectories, _
            matchRegularExpression, _
            fileFilter, _
            stateObject, _
            New AsyncCallback(AddressOf DownloadAsyncCallback) _
        )
    End Function
    ''' <summary>This is the asynchronous begin method, which allows end users to download the 
    ''' contents of a directory to the local file system.  When downloading, the step of 
    ''' listing and downloading the remote directory contents is performed in the background, 
    ''' as well as all downloading logic.</summary>
    ''' <param name="sourcePathName">Relative or fully qualified path to the remote directory 
    ''' to download.</param>
    ''' <param name="destinationPathName">Path to the directory on the local file system.</param>
    ''' <param name="includeSubDirectories">Indicates if the contents of subdirectories will be 
    ''' downloaded.  This is recursive.</param>
    ''' <param name="matchRegularExpression">A Regular Expression object restricting the file names 
    ''' to be downloaded.  Default is Nothing.</param>
    ''' <param name="fileFilter">An implementation of the <see cref="IFileFilter"></see> 
    ''' interface for filtering the download.  This is designed to allow download of files 
    ''' that match certain criteria (for example, all files after a certain date).</param>
    ''' <param name="stateObject">Optional object to track <see cref="IAsyncResult"></see> 
    ''' objects.</param>
    ''' <param name="asyncCallback">The method called at the completion of the asynchronous 
    ''' operation.</param>
    ''' <returns>Returns an object implementing <see cref="IAsyncResult"></see> which allows 
    ''' end users to track the progress of the asynchronous operation.  When this object is 
    ''' passed to EndDownload, this method waits until the operation is completed.</returns>
    ''' <exception cref="FtpException">An error occurred  during file transfer or establishing 
    ''' a data connection, or the permission was denied to access the local or remote file system
    ''' requested.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    ''' <example>
    ''' </example>
    Public Function BeginDownload( _
            ByVal sourcePathName As String, _
            ByVal destinationPathName As String, _
            ByVal includeSubDirectories As Boolean, _
            ByVal matchRegularExpression As Regex, _
            ByVal fileFilter As IFileFilter, _
            ByVal stateObject As Object, _
            ByVal asyncCallback As AsyncCallback _
        ) As IAsyncResult

        Dim staticMethodDelegate As New DownloadCallback(AddressOf Download)

        Return staticMethodDelegate.BeginInvoke( _
            sourcePathName, destinationPathName, _
            includeSubDirectories, _
            matchRegularExpression, _
            fileFilter, _
            asyncCallback, _
            stateObject _
        )

    End Function

    ''' <summary>This is the asynchronous begin method, which allows end users to remove the 
    ''' contents of a directory tree on the remote file system.  When removing, the step of 
    ''' listing the remote directory contents is performed in the background, as well as 
    ''' all logic to delete its files.</summary>
    ''' <param name="pathName">The path of the directory to be deleted.</param>
    ''' <returns>Returns an object implementing <see cref="IAsyncResult"></see> which allows 
    ''' end users to track the progress of the asynchronous operation.  When this object is 
    ''' passed to EndRemove, this method waits until the operation is completed.</returns>
    ''' <exception cref="FtpException">An error occured when deleting the files in the directory
    ''' tree or when deleting the directories.  This includes not having permission to delete the
    ''' files or directories.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when any of the files in the path contents to be deleted.
    ''' </remarks>
    ''' <example>
    ''' <code>
    ''' Module Module1
    ''' 
    '''     Sub Main()
    ''' 
    '''         Dim ftpClient As FtpClient
    ''' 
    '''         Using ftpClient
    '''             ' Remove (delete) the "/abc" directory and all the files
    '''             ' contained on the remote computer.
    '''             Console.WriteLine("Removing...")
    '''             Dim countDownloaded As Integer = 0
    '''             AddHandler ftpClient.MultiFile.RemoveCompleted, _
    '''                 AddressOf RemoveCompleted
    '''             AddHandler ftpClient.MultiFile.FileDeleted, _
    '''                 AddressOf FileDeleted
    '''             ftpClient.Login()
    '''             ftpClient.MultiFile.BeginRemove( "/abc" )
    '''             Dim result As Boolean = True
    '''             While (result)
    '''                 ' Result loop allows a message to be written to the user
    '''                 ' periodically while the upload operation is performed
    '''                 ' in the background.
    '''                 result = _
    '''                     result.AsyncWaitHandle.WaitOne(5000, True)
    '''             End While
    '''        End Using
    '''     End Sub
    ''' End Module
    ''' </code>
    ''' </example>
    Public Function BeginRemove( _
            ByVal pathName As String _
        ) As IAsyncResult

        Return Me.BeginRemove( _
            pathName, _
            Nothing _
        )

    End Function

    ''' <summary>This is the asynchronous begin method, which allows end users to remove the 
    ''' contents of a directory tree on the remote file system.  When removing, the step of 
    ''' listing the remote directory contents is performed in the background, as well as 
    ''' all logic to delete its files.</summary>
    ''' <param name="pathName">The path of the directory to be deleted.</param>
    ''' <param name="stateObject">Optional object to track <see cref="IAsyncResult"></see> 
    ''' objects.</param>
    ''' <returns>Returns an object implementing <see cref="IAsyncResult"></see> which allows 
    ''' end users to track the progress of the asynchronous operation.  When this object is 
    ''' passed to EndRemove, this method waits until the operation is completed.</returns>
    ''' <exception cref="FtpException">An error occured when deleting the files in the directory
    ''' tree or when deleting the directories.  This includes not having permission to delete the
    ''' files or directories.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when any of the files in the path contents to be deleted.
    ''' </remarks>
    ''' <example>
    ''' </example>
    Public Function BeginRemove( _
            ByVal pathName As String, _
            ByVal stateObject As Object _
        ) As IAsyncResult

        Return Me.BeginRemove( _
            pathName, _
            stateObject, _
            New AsyncCallback(AddressOf RemoveAsyncCallback) _
        )

    End Function

    ''' <summary>This is the asynchronous begin method, which allows end users to remove the 
    ''' contents of a directory tree on the remote file system.  When removing, the step of 
    ''' listing the remote directory contents is performed in the background, as well as 
    ''' all logic to delete its files.</summary>
    ''' <param name="pathName">The path of the directory to be deleted.</param>
    ''' <param name="stateObject">Optional object to track <see cref="IAsyncResult"></see> 
    ''' objects.</param>
    ''' <param name="asyncCallback">The method called at the completion of the asynchronous 
    ''' operation.</param>
    ''' <returns>Returns an object implementing <see cref="IAsyncResult"></see> which allows 
    ''' end users to track the progress of the asynchronous operation.  When this object is 
    ''' passed to EndRemove, this method waits until the operation is completed.</returns>
    ''' <exception cref="FtpException">An error occured when deleting the files in the directory
    ''' tree or when deleting the directories.  This includes not having permission to delete the
    ''' files or directories.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when any of the files in the path contents to be deleted.
    ''' </remarks>
    ''' <example>
    ''' </example>
    Public Function BeginRemove( _
            ByVal pathName As String, _
            ByVal stateObject As Object, _
            ByVal asyncCallback As AsyncCallback _
        ) As IAsyncResult

        Dim staticMethodDelegate As New RemoveCallback(AddressOf Remove)

        Return staticMethodDelegate.BeginInvoke( _
            pathName, _
            asyncCallback, _
            stateObject _
        )

    End Function

    ''' <summary>This is the asynchronous begin method, which allows end users to upload the 
    ''' contents of a directory on the local file system to the remote file system.  When 
    ''' uploading, the step of listing and uploading the directory contents is performed 
    ''' in the background, as well as all uploading logic.</summary>
    ''' <param name="sourcePathName">Relative or fully qualified path to the directory 
    ''' on the local computer.</param>
    ''' <param name="destinationPathName">Path to the directory on the remote file system.</param>
    ''' <param name="includeSubDirectories">Indicates if the contents of subdirectories will be 
    ''' uploaded.  This is recursive.</param>
    ''' <param name="matchRegularExpression">A Regular Expression object restricting the file names 
    ''' to be uploaded.  Default is Nothing.</param>
    ''' <param name="fileFilter">An implementation of the <see cref="IFileFilter"></see> 
    ''' interface for filtering the upload.  This is designed to allow uploading of files 
    ''' that match certain criteria (for example, all files after a certain date).</param>
    ''' <returns>Returns an object implementing <see cref="IAsyncResult"></see> which allows 
    ''' end users to track the progress of the asynchronous operation.  When this object is 
    ''' passed to EndUpload, this method waits until the operation is completed.</returns>
    ''' <exception cref="FtpException">An error occurred  during file transfer or establishing 
    ''' a data connection, or the permission was denied to access the local or remote file system
    ''' requested.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    ''' <example>
    ''' </example>
    Public Function BeginUpload( _
            ByVal sourcePathName As String, _
            ByVal destinationPathName As String, _
            ByVal includeSubDirectories As Boolean, _
            ByVal matchRegularExpression As Regex, _
            ByVal fileFilter As IFileFilter _
        ) As IAsyncResult

        Return Me.BeginUpload( _
            sourcePathName, destinationPathName, _
            includeSubDirectories, _
            matchRegularExpression, _
            fileFilter, _
            Nothing _
        )

    End Function
    ''' <summary>This is the asynchronous begin method, which allows end users to upload the 
    ''' contents of a directory on the local file system to the remote file system.  When 
    ''' uploading, the step of listing and uploading the directory contents is performed 
    ''' in the background, as well as all uploading logic.</summary>
    ''' <param name="sourcePathName">Relative or fully qualified path to the directory 
    ''' on the local computer.</param>
    ''' <param name="destinationPathName">Path to the directory on the remote file system.</param>
    ''' <param name="includeSubDirectories">Indicates if the contents of subdirectories will be 
    ''' uploaded.  This is recursive.</param>
    ''' <param name="matchRegularExpression">A Regular Expression object restricting the file names 
    ''' to be uploaded.  Default is Nothing.</param>
    ''' <param name="fileFilter">An implementation of the <see cref="IFileFilter"></see> 
    ''' interface for filtering the upload.  This is designed to allow uploading of files 
    ''' that match certain criteria (for example, all files after a certain date).</param>
    ''' <param name="stateObject">Optional object to track <see cref="IAsyncResult"></see> 
    ''' objects.</param>
    ''' <returns>Returns an object implementing <see cref="IAsyncResult"></see> which allows 
    ''' end users to track the progress of the asynchronous operation.  When this object is 
    ''' passed to EndUpload, this method waits until the operation is completed.</returns>
    ''' <exception cref="FtpException">An error occurred  during file transfer or establishing 
    ''' a data connection, or the permission was denied to access the local or remote file system
    ''' requested.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    ''' <example>
    ''' </example>
    Public Function BeginUpload( _
            ByVal sourcePathName As String, _
            ByVal destinationPathName As String, _
            ByVal includeSubDirectories As Boolean, _
            ByVal matchRegularExpression As Regex, _
            ByVal fileFilter As IFileFilter, _
            ByVal stateObject As Object _
        ) As IAsyncResult

        Return Me.BeginUpload( _
            sourcePathName, destinationPathName, _
            includeSubDirectories, _
            matchRegularExpression, _
            fileFilter, _
            stateObject, _
            New AsyncCallback(AddressOf UploadAsyncCallback) _
        )

    End Function
    ''' <summary>This is the asynchronous begin method, which allows end users to upload the 
    ''' contents of a directory on the local file system to the remote file system.  When 
    ''' uploading, the step of listing and uploading the directory contents is performed 
    ''' in the background, as well as all uploading logic.</summary>
    ''' <param name="sourcePathName">Relative or fully qualified path to the directory 
    ''' on the local computer.</param>
    ''' <param name="destinationPathName">Path to the directory on the remote file system.</param>
    ''' <param name="includeSubDirectories">Indicates if the contents of subdirectories will be 
    ''' uploaded.  This is recursive.</param>
    ''' <param name="matchRegularExpression">A Regular Expression object restricting the file names 
    ''' to be uploaded.  Default is Nothing.</param>
    ''' <param name="fileFilter">An implementation of the <see cref="IFileFilter"></see> 
    ''' interface for filtering the upload.  This is designed to allow uploading of files 
    ''' that match certain criteria (for example, all files after a certain date).</param>
    ''' <param name="stateObject">Optional object to track <see cref="IAsyncResult"></see> 
    ''' objects.</param>
    ''' <returns>Returns an object implementing <see cref="IAsyncResult"></see> which allows 
    ''' end users to track the progress of the asynchronous operation.  When this object is 
    ''' passed to EndUpload, this method waits until the operation is completed.</returns>
    ''' <exception cref="FtpException">An error occurred  during file transfer or establishing 
    ''' a data connection, or the permission was denied to access the local or remote file system
    ''' requested.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    ''' <example>
    ''' </example>
    Public Function BeginUpload( _
            ByVal sourcePathName As String, _
            ByVal destinationPathName As String, _
            ByVal includeSubDirectories As Boolean, _
            ByVal matchRegularExpression As Regex, _
            ByVal fileFilter As IFileFilter, _
            ByVal stateObject As Object, _
            ByVal asyncCallback As AsyncCallback _
        ) As IAsyncResult

        Dim staticMethodDelegate As New UploadCallback( _
            AddressOf Me.Upload _
        )

        Return staticMethodDelegate.BeginInvoke( _
            sourcePathName, destinationPathName, _
            includeSubDirectories, _
            matchRegularExpression, _
            fileFilter, _
            asyncCallback, _
            stateObject _
        )

    End Function

    Private Function CreateFullName( _
            ByVal pathName As String, _
            ByVal name As String, _
            ByVal directorySeparator As Char _
        ) As String

        Dim stringBuilder As New StringBuilder
        stringBuilder.Append(pathName)
        If (pathName(pathName.Length - 1) <> directorySeparator) Then
            stringBuilder.Append(directorySeparator)
        End If
        stringBuilder.Append(name)
        Return stringBuilder.ToString

    End Function

    ''' <summary>This is the synchronous method, which allows end users to download the 
    ''' contents of a directory to the local file system.</summary>
    ''' <param name="sourcePathName">Relative or fully qualified path to the remote directory 
    ''' to download.</param>
    ''' <param name="destinationPathName">Path to the directory on the local file system.</param>
    ''' <param name="includeSubDirectories">Indicates if the contents of subdirectories will be 
    ''' downloaded.  This is recursive.</param>
    ''' <param name="matchRegularExpression">A Regular Expression object restricting the file names 
    ''' to be downloaded.  Default is Nothing.</param>
    ''' <param name="fileFilter">An implementation of the <see cref="IFileFilter"></see> 
    ''' interface for filtering the download.  This is designed to allow downloads of files 
    ''' that match certain criteria (for example, all files after a certain date).</param>
    ''' <exception cref="FtpException">An error occurred  during file transfer or establishing 
    ''' a data connection, or the permission was denied to access the local or remote file system
    ''' requested.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    ''' <example>
    ''' </example>
    Public Sub Download( _
            ByVal sourcePathName As String, _
            ByVal destinationPathName As String, _
            ByVal includeSubDirectories As Boolean, _
            ByVal matchRegularExpression As Regex, _
            ByVal fileFilter As IFileFilter _
        )

        Try

            Ftp.TraceEntry( _
                className, "Download", _
                sourcePathName, destinationPathName, _
                includeSubDirectories, matchRegularExpression, fileFilter _
            )

            If (Ftp.TraceEnabled) Then
                Ftp.Trace("Downloading files from " & sourcePathName & " to " & destinationPathName)
                Ftp.Trace("Include subdirectories: " & includeSubDirectories.ToString)
                If (matchRegularExpression IsNot Nothing) Then
                    Ftp.Trace("Regular expression: " & matchRegularExpression.ToString)
                End If
                If (fileFilter IsNot Nothing) Then
                    Ftp.Trace("File filter: " & fileFilter.GetType.FullName)
                End If
            End If

            Dim directoryList As String() = ListRemoteDirectory(sourcePathName)
            Dim directoryListItems As DirectoryListItem() = _
                DirectoryListParser.ParseDirectoryList(directoryList)
            For Each directoryListItem As DirectoryListItem In directoryListItems
                If (directoryListItem.Name.IndexOfAny(New Char() {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar}) >= 0) OrElse _
                    (directoryListItem.Name = ".") OrElse (directoryListItem.Name = "..") Then
                    If (Ftp.TraceEnabled) Then
                        Ftp.Trace(directoryListItem.Name & " is not a valid local name")
                    End If
                    Continue For
                End If
                Dim remoteAbsoluteName As String = _
                    CreateFullName(sourcePathName, directoryListItem.Name, remoteDirectorySeparator)
                Dim localAbsoluteName As String = _
                    CreateFullName(destinationPathName, directoryListItem.Name, Path.DirectorySeparatorChar)
                If (directoryListItem.ItemType = DirectoryListItemType.Directory) Then
                    If (includeSubDirectories) Then
                        If Not Directory.Exists(localAbsoluteName) Then
                            Directory.CreateDirectory(localAbsoluteName)
                        End If
                        Me.Download( _
                            remoteAbsoluteName, localAbsoluteName, _
                            includeSubDirectories, _
                            matchRegularExpression, _
                            fileFilter _
                        )
                    End If
                ElseIf _
                    ((matchRegularExpression Is Nothing) OrElse _
                        (matchRegularExpression.IsMatch(directoryListItem.Name))) Then

                    If ((fileFilter Is Nothing) OrElse _
                        (fileFilter.IsFileToBeDownloaded(directoryListItem))) Then

                        If (Not Directory.Exists(destinationPathName)) Then
                            Directory.CreateDirectory(destinationPathName)
                        End If
                        ftpClient.RemoteFile.Download(remoteAbsoluteName, localAbsoluteName)
                        OnFileDownloaded(remoteAbsoluteName)

                    Else
                        If (Ftp.TraceEnabled) Then
                            Ftp.Trace(directoryListItem.Name & " does not match file filter")
                        End If
                    End If
                Else
                    If (Ftp.TraceEnabled) Then
                        Ftp.Trace(directoryListItem.Name & " does not match regular expression")
                    End If
                End If

            Next directoryListItem

        Catch exception As Exception

            Ftp.Trace(exception)
            Throw exception

        Finally

            Ftp.TraceExit(className, "Download")

        End Try  ' Try... Finally

    End Sub

    Private Sub DownloadAsyncCallback( _
            ByVal asyncResult As IAsyncResult _
        )

        OnDownloadCompleted(asyncResult)

    End Sub

    ''' <summary>Ends the asynchronous download operation.</summary>
    ''' <param name="asyncResult">Instance of <see cref="IAsyncResult"></see> object 
    ''' returned from either <see cref="BeginDownload(String, String, Boolean, Regex, IFileFilter, Object)"></see> 
    ''' or <see cref="BeginDownload(String, String, Boolean, Regex, IFileFilter, Object, AsyncCallback)"></see>.
    ''' </param>
    ''' <exception cref="FtpException">An error occurred during the asynchronous download operation.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    Public Sub EndDownload( _
            ByVal asyncResult As IAsyncResult _
        )

        Dim asyncDelegate As DownloadCallback = _
            DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, DownloadCallback)
        asyncDelegate.EndInvoke(asyncResult)

    End Sub

    ''' <summary>Ends the asynchronous remove operation.</summary>
    ''' <param name="asyncResult">Instance of <see cref="IAsyncResult"></see> object 
    ''' returned from either <see cref="BeginRemove(String)"></see>, 
    ''' <see cref="BeginRemove(String, Object)"></see>, or <see cref="BeginRemove(String, Object, AsyncCallback)"></see>.
    ''' </param>
    ''' <exception cref="FtpException">An error occured during the asynchronous remove operation.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when any of the files in the path contents to be deleted.
    ''' </remarks>
    Public Sub EndRemove( _
            ByVal asyncResult As IAsyncResult _
        )

        Dim asyncDelegate As RemoveCallback = _
            DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, RemoveCallback)
        asyncDelegate.EndInvoke(asyncResult)

    End Sub

    ''' <summary>Ends the asynchronous upload operation.</summary>
    ''' <param name="asyncResult">Instance of <see cref="IAsyncResult"></see> object 
    ''' returned from either <see cref="BeginUpload(String, String, Boolean, Regex, IFileFilter, Object)"></see> 
    ''' or <see cref="BeginUpload(String, String, Boolean, Regex, IFileFilter, Object, AsyncCallback)"></see>.
    ''' </param>
    ''' <exception cref="FtpException">An error occurred during the asynchronous upload operation.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    Public Sub EndUpload( _
            ByVal asyncResult As IAsyncResult _
        )

        Dim asyncDelegate As UploadCallback = _
            DirectCast(DirectCast(asyncResult, AsyncResult).AsyncDelegate, UploadCallback)
        asyncDelegate.EndInvoke(asyncResult)

    End Sub

    Private Function ListRemoteDirectory( _
            ByVal directoryName As String _
        ) As String()

        Dim lastWorkingDirectory As String = ftpClient.RemoteDirectory.GetCurrent
        ftpClient.RemoteDirectory.Change(directoryName)
        Dim directoryList As String()
        Try
            directoryList = ftpClient.RemoteDirectory.List( _
                Nothing _
            )
        Finally
            ftpClient.RemoteDirectory.Change(lastWorkingDirectory)
        End Try
        Return directoryList

    End Function

    ''' <summary>Occurs when a directory has been removed from the remote computer.</summary>
    ''' <remarks>To elevate to the user interface thread in the event the event is raised 
    ''' on a different thread, implement the <see cref="ComponentModel.ISynchronizeInvoke.InvokeRequired"></see> 
    ''' property and <see cref="ComponentModel.ISynchronizeInvoke.Invoke(Delegate, Object())"></see> method of 
    ''' the property provided with the <see cref="FtpClient"></see> via <see cref="FtpClient.SynchronizingObject"></see>.
    ''' Visual Basic and the .NET Framework do support the <see cref="BackgroundWorker"></see> class and the 
    ''' WinForm and WPF design applications which bind their own progress indicators to the 
    ''' <see cref="AsyncCompletedEventArgs.UserState"></see> object in the 
    ''' <see cref="AsyncCompletedEventArgs"></see> /&gt; object passed to the event handler.
    ''' </remarks>
    Public Event DirectoryRemoved As MultiFileEventHandler

    ''' <summary>Occurs when an asynchronous download (begun with <see cref="BeginDownload(String, String, Boolean, Regex, IFileFilter, Object)"></see> 
    ''' or <see cref="BeginDownload(String, String, Boolean, Regex, IFileFilter, Object, AsyncCallback)"></see>)
    ''' is completed in its entirety.
    ''' <param name="sender">The object initiating the event.</param>
    ''' <param name="e">Object of type <see cref="FtpOperationCompletedEventArgs"></see> 
    ''' containing the <see cref="FtpClient"></see> and "state object".</param>
    ''' </summary>
    ''' <remarks>To elevate to the user interface thread in the event the event is raised 
    ''' on a different thread, implement the <see cref="ComponentModel.ISynchronizeInvoke.InvokeRequired"></see> 
    ''' property and <see cref="ComponentModel.ISynchronizeInvoke.Invoke(Delegate, Object())"></see> method of 
    ''' the property provided with the <see cref="FtpClient"></see> via <see cref="FtpClient.SynchronizingObject"></see>.
    ''' Visual Basic and the .NET Framework do support the <see cref="BackgroundWorker"></see> class and the 
    ''' WinForm and WPF design applications which bind their own progress indicators to the 
    ''' <see cref="AsyncCompletedEventArgs.UserState"></see> object in the 
    ''' <see cref="AsyncCompletedEventArgs"></see> /&gt; object passed to the event handler.
    ''' </remarks>
    Public Event DownloadCompleted As FtpOperationCompletedEventHandler

    ''' <summary>Occurs when a file has been deleted from the remote computer.</summary>
    ''' <remarks>To elevate to the user interface thread in the event the event is raised 
    ''' on a different thread, implement the <see cref="ComponentModel.ISynchronizeInvoke.InvokeRequired"></see> 
    ''' property and <see cref="ComponentModel.ISynchronizeInvoke.Invoke(Delegate, Object())"></see> method of 
    ''' the property provided with the <see cref="FtpClient"></see> via <see cref="FtpClient.SynchronizingObject"></see>.
    ''' Visual Basic and the .NET Framework do support the <see cref="BackgroundWorker"></see> class and the 
    ''' WinForm and WPF design applications which bind their own progress indicators to the 
    ''' <see cref="AsyncCompletedEventArgs.UserState"></see> object in the 
    ''' <see cref="AsyncCompletedEventArgs"></see> /&gt; object passed to the event handler.
    ''' </remarks>
    Public Event FileDeleted As MultiFileEventHandler

    ''' <summary>Occurs when a file has been downloaded from the remote computer.</summary>
    ''' <remarks>To elevate to the user interface thread in the event the event is raised 
    ''' on a different thread, implement the <see cref="ComponentModel.ISynchronizeInvoke.InvokeRequired"></see> 
    ''' property and <see cref="ComponentModel.ISynchronizeInvoke.Invoke(Delegate, Object())"></see> method of 
    ''' the property provided with the <see cref="FtpClient"></see> via <see cref="FtpClient.SynchronizingObject"></see>.
    ''' Visual Basic and the .NET Framework do support the <see cref="BackgroundWorker"></see> class and the 
    ''' WinForm and WPF design applications which bind their own progress indicators to the 
    ''' <see cref="AsyncCompletedEventArgs.UserState"></see> object in the 
    ''' <see cref="AsyncCompletedEventArgs"></see> /&gt; object passed to the event handler.
    ''' </remarks>
    Public Event FileDownloaded As MultiFileEventHandler

    ''' <summary>Occurs when a file has been uploaded to the remote computer.</summary>
    ''' <remarks>To elevate to the user interface thread in the event the event is raised 
    ''' on a different thread, implement the <see cref="ComponentModel.ISynchronizeInvoke.InvokeRequired"></see> 
    ''' property and <see cref="ComponentModel.ISynchronizeInvoke.Invoke(Delegate, Object())"></see> method of 
    ''' the property provided with the <see cref="FtpClient"></see> via <see cref="FtpClient.SynchronizingObject"></see>.
    ''' Visual Basic and the .NET Framework do support the <see cref="BackgroundWorker"></see> class and the 
    ''' WinForm and WPF design applications which bind their own progress indicators to the 
    ''' <see cref="AsyncCompletedEventArgs.UserState"></see> object in the 
    ''' <see cref="AsyncCompletedEventArgs"></see> /&gt; object passed to the event handler.
    ''' </remarks>
    Public Event FileUploaded As MultiFileEventHandler

    ''' <summary>Occurs when an asynchronous remove (begun with <see cref="BeginRemove(String, Object)"></see> 
    ''' or <see cref="BeginRemove(String, Object, AsyncCallback)"></see>)
    ''' is completed in its entirety.</summary>
    ''' <remarks>To elevate to the user interface thread in the event the event is raised 
    ''' on a different thread, implement the <see cref="ComponentModel.ISynchronizeInvoke.InvokeRequired"></see> 
    ''' property and <see cref="ComponentModel.ISynchronizeInvoke.Invoke(Delegate, Object())"></see> method of 
    ''' the property provided with the <see cref="FtpClient"></see> via <see cref="FtpClient.SynchronizingObject"></see>.
    ''' </remarks>
    Public Event RemoveCompleted As FtpOperationCompletedEventHandler

    ''' <summary>Occurs when an asynchronous upload (begun with <see cref="BeginUpload(String, String, Boolean, Regex, IFileFilter, Object)"></see> 
    ''' or <see cref="BeginUpload(String, String, Boolean, Regex, IFileFilter, Object, AsyncCallback)"></see>)
    ''' is completed in its entirety.</summary>
    ''' <remarks>To elevate to the user interface thread in the event the event is raised 
    ''' on a different thread, implement the <see cref="ComponentModel.ISynchronizeInvoke.InvokeRequired"></see> 
    ''' property and <see cref="ComponentModel.ISynchronizeInvoke.Invoke(Delegate, Object())"></see> method of 
    ''' the property provided with the <see cref="FtpClient"></see> via <see cref="FtpClient.SynchronizingObject"></see>.
    ''' </remarks>
    Public Event UploadCompleted As FtpOperationCompletedEventHandler

    Private Sub OnDirectoryRemoved( _
            ByVal remotePath As String _
        )
        If DirectoryRemovedEvent IsNot Nothing Then
            If (ftpClient.SynchronizingObject IsNot Nothing) Then
                ftpClient.SynchronizingObject.BeginInvoke( _
                    DirectoryRemovedEvent, _
                    New Object() {Me, New MultiFileEventArgs(remotePath)} _
                )
            Else
                RaiseEvent DirectoryRemoved( _
                    Me, New MultiFileEventArgs(remotePath) _
                )
            End If
        End If
    End Sub

    Private Sub OnDownloadCompleted( _
            ByVal asyncResult As IAsyncResult _
        )
        If DownloadCompletedEvent IsNot Nothing Then
            If (ftpClient.SynchronizingObject IsNot Nothing) Then
                ftpClient.SynchronizingObject.BeginInvoke( _
                    DownloadCompletedEvent, _
                    New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)} _
                )
            Else
                RaiseEvent DownloadCompleted( _
                    Me, New FtpOperationCompletedEventArgs(asyncResult) _
                )
            End If
        End If
    End Sub

    Private Sub OnFileDeleted( _
            ByVal remotePath As String _
        )
        If FileDeletedEvent IsNot Nothing Then
            If (ftpClient.SynchronizingObject IsNot Nothing) Then
                ftpClient.SynchronizingObject.BeginInvoke( _
                    FileDeletedEvent, _
                    New Object() {Me, New MultiFileEventArgs(remotePath)} _
                )
            Else
                RaiseEvent FileDeleted( _
                    Me, New MultiFileEventArgs(remotePath) _
                )
            End If
        End If
    End Sub

    Private Sub OnFileDownloaded( _
            ByVal remotePath As String _
        )
        If FileDownloadedEvent IsNot Nothing Then
            If (ftpClient.SynchronizingObject IsNot Nothing) Then
                ftpClient.SynchronizingObject.BeginInvoke( _
                    FileDownloadedEvent, _
                    New Object() {Me, New MultiFileEventArgs(remotePath)} _
                )
            Else
                RaiseEvent FileDownloaded( _
                    Me, New MultiFileEventArgs(remotePath) _
                )
            End If
        End If
    End Sub

    Private Sub OnFileUploaded( _
            ByVal remotePath As String _
        )
        If FileUploadedEvent IsNot Nothing Then
            If (ftpClient.SynchronizingObject IsNot Nothing) Then
                ftpClient.SynchronizingObject.BeginInvoke( _
                    FileUploadedEvent, _
                    New Object() {Me, New MultiFileEventArgs(remotePath)} _
                )
            Else
                RaiseEvent FileUploaded( _
                    Me, New MultiFileEventArgs(remotePath) _
                )
            End If
        End If
    End Sub

    Private Sub OnRemoveCompleted( _
            ByVal asyncResult As IAsyncResult _
        )
        If RemoveCompletedEvent IsNot Nothing Then
            If (ftpClient.SynchronizingObject IsNot Nothing) Then
                ftpClient.SynchronizingObject.BeginInvoke( _
                    RemoveCompletedEvent, _
                    New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)} _
                )
            Else
                RaiseEvent RemoveCompleted( _
                    Me, New FtpOperationCompletedEventArgs(asyncResult) _
                )
            End If
        End If
    End Sub

    Private Sub OnUploadCompleted( _
            ByVal asyncResult As IAsyncResult _
        )
        If UploadCompletedEvent IsNot Nothing Then
            If (ftpClient.SynchronizingObject IsNot Nothing) Then
                ftpClient.SynchronizingObject.BeginInvoke( _
                    UploadCompletedEvent, _
                    New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)} _
                )
            Else
                RaiseEvent UploadCompleted( _
                    Me, New FtpOperationCompletedEventArgs(asyncResult) _
                )
            End If
        End If
    End Sub

    ''' <summary>This is the synchronous method, which allows end users to remove the 
    ''' contents of a directory tree on the remote file system.</summary>
    ''' <param name="pathName">The path of the directory to be deleted.</param>
    ''' <exception cref="FtpException">An error occured when deleting the files in the directory
    ''' tree or when deleting the directories.  This includes not having permission to delete the
    ''' files or directories.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when any of the files in the path contents to be deleted.
    ''' </remarks>
    Public Sub Remove( _
            ByVal pathName As String _
        )

        Try

            Ftp.TraceEntry(className, "Remove", pathName)
            If (Ftp.TraceEnabled) Then
                Ftp.Trace("Removing directory and contents " & pathName)
            End If

            Dim directoryList As String() = ListRemoteDirectory(pathName)
            Dim directoryListItems As DirectoryListItem() = _
                DirectoryListParser.ParseDirectoryList(directoryList)
            For Each directoryListItem As DirectoryListItem In directoryListItems
                Dim fullName As String = _
                    CreateFullName(pathName, directoryListItem.Name, remoteDirectorySeparator)
                If (directoryListItem.ItemType = DirectoryListItemType.Directory) Then
                    Me.Remove(fullName)
                    OnDirectoryRemoved(fullName)
                Else
                    ftpClient.RemoteFile.Delete(fullName)
                    OnFileDeleted(fullName)
                End If
            Next directoryListItem

            ftpClient.RemoteDirectory.Remove(pathName)

        Catch exception As Exception

            Ftp.Trace(exception)
            Throw exception

        Finally

            Ftp.TraceExit(className, "Remove")

        End Try  ' Try... Finally

    End Sub

    Private Sub RemoveAsyncCallback( _
            ByVal asyncResult As IAsyncResult _
        )

        OnRemoveCompleted(asyncResult)

    End Sub

    ''' <summary>This is the synchronous method, which allows end users to upload the 
    ''' contents of a directory on the local file system to the remote file system.</summary>
    ''' <param name="sourcePathName">Relative or fully qualified path to the directory 
    ''' on the local computer.</param>
    ''' <param name="destinationPathName">Path to the directory on the remote file system.</param>
    ''' <param name="includeSubDirectories">Indicates if the contents of subdirectories will be 
    ''' uploaded.  This is recursive.</param>
    ''' <param name="matchRegularExpression">A Regular Expression object restricting the file names 
    ''' to be uploaded.  Default is Nothing.</param>
    ''' <param name="fileFilter">An implementation of the <see cref="IFileFilter"></see> 
    ''' interface for filtering the upload.  This is designed to allow uploads of files 
    ''' that match certain criteria (for example, all files after a certain date).</param>
    ''' <exception cref="FtpException">An error occurred  during file transfer or establishing 
    ''' a data connection, or the permission was denied to access the local or remote file system
    ''' requested.</exception>
    ''' <remarks>An <see cref="FtpOperationCompletedEventArgs.Exception"></see> contained in the 
    ''' completed event args (of type <see cref="FtpOperationCompletedEventArgs"></see>) indicates
    ''' permission was denied when accessing the remote file system, was denied for accessing 
    ''' the local file system, or the local or remote file system was unavailable.
    ''' </remarks>
    ''' <example>
    ''' </example>
    Public Sub Upload( _
            ByVal sourcePathName As String, _
            ByVal destinationPathName As String, _
            ByVal includeSubDirectories As Boolean, _
            ByVal matchRegularExpression As Regex, _
            ByVal fileFilter As IFileFilter _
        )

        Try

            Ftp.TraceEntry( _
                className, "Upload", _
                sourcePathName, destinationPathName, _
                includeSubDirectories, matchRegularExpression, fileFilter _
            )

            If (Ftp.TraceEnabled) Then
                Ftp.Trace("Uploading files from " & sourcePathName & " to " & destinationPathName)
                Ftp.Trace("Include subdirectories: " & includeSubDirectories.ToString)
                If (matchRegularExpression IsNot Nothing) Then
                    Ftp.Trace("Regular expression: " & matchRegularExpression.ToString)
                End If
                If (fileFilter IsNot Nothing) Then
                    Ftp.Trace("File filter: " & fileFilter.GetType.FullName)
                End If
            End If

            Try
                ftpClient.RemoteDirectory.Make(destinationPathName)
            Catch

            End Try

            Dim fileNames As String() = Directory.GetFiles(sourcePathName)
            For i As Integer = 0 To fileNames.Length - 1
                Dim fileName As String = Path.GetFileName(fileNames(i))
                If _
                    ((matchRegularExpression Is Nothing) OrElse _
                        (matchRegularExpression.IsMatch(fileName))) Then

                    If ((fileFilter Is Nothing) OrElse _
                        (fileFilter.IsFileToBeUploaded(fileName))) Then
                        Dim remoteFullName As String = _
                            CreateFullName(destinationPathName, fileName, remoteDirectorySeparator)
                        ftpClient.RemoteFile.Upload(fileNames(i), remoteFullName)
                        OnFileUploaded(remoteFullName)
                    Else
                        If (Ftp.TraceEnabled) Then
                            Ftp.Trace(fileName & " does not match file filter")
                        End If
                    End If
                Else
                    If (Ftp.TraceEnabled) Then
                        Ftp.Trace(fileName & " does not match regular expression")
                    End If
                End If
            Next

            If (includeSubDirectories) Then
                Dim directoryNames As String() = Directory.GetDirectories(sourcePathName)
                For i As Integer = 0 To directoryNames.Length - 1
                    Dim remoteFullDirectoryName As String = _
                        CreateFullName( _
                            destinationPathName, _
                            Path.GetFileName(directoryNames(i)), _
                            remoteDirectorySeparator _
                        )
                    Me.Upload(directoryNames(i), remoteFullDirectoryName, includeSubDirectories, matchRegularExpression, fileFilter)
                Next i
            End If

        Catch exception As Exception

            Ftp.Trace(exception)
            Throw exception

        Finally

            Ftp.TraceExit(className, "Upload")

        End Try  ' Try... Finally

    End Sub

    Private Sub UploadAsyncCallback( _
            ByVal asyncResult As IAsyncResult _
        )

        OnUploadCompleted(asyncResult)

    End Sub

#End Region  ' Methods

#Region "Delegates"

    Private Delegate Sub DownloadCallback( _
        ByVal sourcePathName As String, _
        ByVal destinationPathName As String, _
        ByVal includeSubDirectories As Boolean, _
        ByVal matchRegularExpression As Regex, _
        ByVal fileFilter As IFileFilter _
    )

    Private Delegate Sub RemoveCallback(ByVal pathName As String)

    Private Delegate Sub UploadCallback( _
        ByVal sourcePathName As String, _
        ByVal destinationPathName As String, _
        ByVal includeSubDirectories As Boolean, _
        ByVal matchRegularExpression As Regex, _
        ByVal fileFilter As IFileFilter _
    )

#End Region  ' Delegates

End Class

End Namespace

Imports System.Text.RegularExpressions

Imports MimeVex.Web.UI.Ftp.Commands
Imports MimeVex.Web.UI.Ftp

Namespace Web.UI.Ftp

  ''' <summary>
  ''' Remote directory operations supported by the FTP client
  ''' </summary>
  ''' <seealso cref="FtpClient.RemoteDirectory"/>
  Public Class RemoteDirectory

#Region " Constants "

    Private Const className As String = "RemoteDirectory"

#End Region

#Region " Delegates "

    ''' <summary>
    ''' Each delegate matches one synchronous method. Begin methods run that method on a thread-pool
    ''' thread through BeginInvoke, and End methods recover the same delegate from the IAsyncResult
    ''' to call EndInvoke.
    ''' </summary>
    Private Delegate Sub ChangeCallback(ByVal pathName As String)
    Private Delegate Sub ChangeToParentCallback()
    Private Delegate Function GetCurrentCallback() As String
    Private Delegate Function ListCallback(ByVal pathName As String) As String()
    Private Delegate Sub MakeCallback(ByVal pathName As String)
    Private Delegate Sub RemoveCallback(ByVal pathName As String)

#End Region

#Region " Events "

    ''' <summary>
    ''' Change working directory completed event
    ''' </summary>
    ''' <seealso cref="BeginChange(String)"/>
    ''' <seealso cref="BeginChange(String, Object)"/>
    ''' <seealso cref="BeginChange(String, Object, AsyncCallback)"/>
    ''' <seealso cref="Change(String)"/>
    Public Event ChangeCompleted As FtpOperationCompletedEventHandler

    ''' <summary>
    ''' Change to parent directory completed event
    ''' </summary>
    ''' <seealso cref="BeginChangeToParent()"/>
    ''' <seealso cref="BeginChangeToParent(Object)"/>
    ''' <seealso cref="BeginChangeToParent(Object, AsyncCallback)"/>
    ''' <seealso cref="ChangeToParent()"/>
    Public Event ChangeToParentCompleted As FtpOperationCompletedEventHandler

    ''' <summary>
    ''' Get current directory completed event
    ''' </summary>
    ''' <seealso cref="BeginGetCurrent()"/>
    ''' <seealso cref="BeginGetCurrent(Object)"/>
    ''' <seealso cref="BeginGetCurrent(Object, AsyncCallback)"/>
    ''' <seealso cref="GetCurrent()"/>
    Public Event GetCurrentCompleted As FtpOperationCompletedEventHandler

    ''' <summary>
    ''' List remote directory completed event
    ''' </summary>
    ''' <seealso cref="BeginList(String)"/>
    ''' <seealso cref="BeginList(String, Object)"/>
    ''' <seealso cref="BeginList(String, Object, AsyncCallback)"/>
    ''' <seealso cref="List(String)"/>
    Public Event ListCompleted As FtpOperationCompletedEventHandler

    ''' <summary>
    ''' List line available for reading event
    ''' </summary>
    ''' <seealso cref="BeginList(String)"/>
    ''' <seealso cref="BeginList(String, Object)"/>
    ''' <seealso cref="List(String)"/>
    Public Event ListLineAvailable As ListLineAvailableEventHandler

    ''' <summary>
    ''' Make directory completed event
    ''' </summary>
    ''' <seealso cref="BeginMake(String)"/>
    ''' <seealso cref="BeginMake(String, Object)"/>
    ''' <seealso cref="BeginMake(String, Object, AsyncCallback)"/>
    ''' <seealso cref="Make(String)"/>
    Public Event MakeCompleted As FtpOperationCompletedEventHandler

    ''' <summary>
    ''' Remove directory completed event
    ''' </summary>
    ''' <seealso cref="BeginRemove(String)"/>
    ''' <seealso cref="BeginRemove(String, Object)"/>
    ''' <seealso cref="BeginRemove(String, Object, AsyncCallback)"/>
    ''' <seealso cref="Remove(String)"/>
    Public Event RemoveCompleted As FtpOperationCompletedEventHandler

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Every operation uses this client's command and data connections. Events go through its
    ''' SynchronizingObject when one is set.
    ''' </summary>
    Friend Sub New(ByVal ftpClient As FtpClient)
      Me.ftpClient = ftpClient
    End Sub

#End Region

#Region " Methods "

#Region " Asynchronous Methods "

#Region " Change Working Directory Methods "

    ''' <summary>
    ''' Begins an asynchronous operation to change the working directory for the client's remote session to relative directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified path of the directory to change to.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to change the working directory.</returns>
    Public Function BeginChange(ByVal pathName As String) As IAsyncResult
      Return BeginChange(pathName, Nothing)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to change the working directory for the client's remote session to relative directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified path of the directory to change to.</param>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to change the working directory.</returns>
    Public Function BeginChange(ByVal pathName As String, ByVal stateObject As Object) As IAsyncResult
      ' The one- and two-argument overloads route completion through ChangeAsyncCallback, which
      ' raises ChangeCompleted.
      Return BeginChange(pathName, stateObject, AddressOf ChangeAsyncCallback)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to change the working directory for the client's remote session to relative directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified path of the directory to change to.</param>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <param name="asyncCallback">The AsyncCallback delegate.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to change the working directory.</returns>
    Public Function BeginChange(ByVal pathName As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
      ' When a caller supplies its own callback, ChangeCompleted is not raised, because the
      ' callback takes the place of ChangeAsyncCallback.
      Dim changeCallback As New ChangeCallback(AddressOf Change)
      ' BeginInvoke takes the method arguments first, then the callback, then the state object.
      ' Exceptions from Change surface only when EndChange is called.
      Return changeCallback.BeginInvoke(pathName, asyncCallback, stateObject)
    End Function

    ''' <summary>
    ''' Operation complete method for an asynchronous change working directory operation.
    ''' </summary>
    ''' <param name="asyncResult">An IAsyncResult that references the asynchronous change working directory operation.</param>
    ''' <seealso cref="BeginChange(String, Object, AsyncCallback)"/>
    Private Sub ChangeAsyncCallback(ByVal asyncResult As IAsyncResult)
      ' This runs on the worker thread after Change returns or throws. The event receives this
      ' IAsyncResult, so a handler can pass it to EndChange.
      OnChangeCompleted(asyncResult)
    End Sub

#End Region

#Region " Change to Parent Directory Methods "

    ''' <summary>
    ''' Begins an asynchronous operation to change the client's remote session to the parent of the current working directory.
    ''' </summary>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to change to the parent directory.</returns>
    Public Function BeginChangeToParent() As IAsyncResult
      Return BeginChangeToParent(Nothing)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to change the client's remote session to the parent of the current working directory.
    ''' </summary>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to change to the parent directory.</returns>
    Public Function BeginChangeToParent(ByVal stateObject As Object) As IAsyncResult
      ' As with BeginChange, passing a caller's callback to the overload below means
      ' ChangeToParentCompleted is not raised.
      Return BeginChangeToParent(stateObject, AddressOf ChangeToParentAsyncCallback)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to change the client's remote session to the parent of the current working directory.
    ''' </summary>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <param name="asyncCallback">The AsyncCallback delegate.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to change to the parent directory.</returns>
    Public Function BeginChangeToParent(ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
      Dim changeToParentCallback As New ChangeToParentCallback(AddressOf ChangeToParent)
      Return changeToParentCallback.BeginInvoke(asyncCallback, stateObject)
    End Function

    ''' <summary>
    ''' Operation complete method for an asynchronous change to parent directory operation.
    ''' </summary>
    ''' <param name="asyncResult">An IAsyncResult that references the asynchronous change to parent directory operation.</param>
    ''' <seealso cref="BeginChangeToParent(Object, AsyncCallback)"/>
    Private Sub ChangeToParentAsyncCallback(ByVal asyncResult As IAsyncResult)
      OnChangeToParentCompleted(asyncResult)
    End Sub

#End Region

#Region " Get Current Directory Methods "

    ''' <summary>
    ''' Begins an asynchronous operation to get the current working directory for the client's remote session.
    ''' </summary>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to get the current working directory.</returns>
    Public Function BeginGetCurrent() As IAsyncResult
      Return BeginGetCurrent(Nothing)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to get the current working directory for the client's remote session.
    ''' </summary>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to get the current working directory.</returns>
    Public Function BeginGetCurrent(ByVal stateObject As Object) As IAsyncResult
      Return BeginGetCurrent(stateObject, AddressOf GetCurrentAsyncCallback)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to get the current working directory for the client's remote session.
    ''' </summary>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <param name="asyncCallback">The AsyncCallback delegate.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to get the current working directory.</returns>
    Public Function BeginGetCurrent(ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
      Dim getCurrentCallback As New GetCurrentCallback(AddressOf GetCurrent)
      ' GetCurrent takes no arguments, so BeginInvoke receives only the callback and the state.
      Return getCurrentCallback.BeginInvoke(asyncCallback, stateObject)
    End Function

    ''' <summary>
    ''' Operation complete method for an asynchronous get current directory operation.
    ''' </summary>
    ''' <param name="asyncResult">An IAsyncResult that references the asynchronous get current directory operation.</param>
    ''' <seealso cref="BeginGetCurrent(Object, AsyncCallback)"/>
    Private Sub GetCurrentAsyncCallback(ByVal asyncResult As IAsyncResult)
      OnGetCurrentCompleted(asyncResult)
    End Sub

#End Region

#Region " List Remote Directory Methods "

    ''' <summary>
    ''' Begins an asynchronous operation to list the contents of a remote directory.
    ''' </summary>
    ''' <param name="pathName">The name of the remote directory to be listed.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to list a remote directory.</returns>
    Public Function BeginList(ByVal pathName As String) As IAsyncResult
      Return BeginList(pathName, Nothing)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to list the contents of a remote directory.
    ''' </summary>
    ''' <param name="pathName">The name of the remote directory to be listed.</param>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to list a remote directory.</returns>
    Public Function BeginList(ByVal pathName As String, ByVal stateObject As Object) As IAsyncResult
      ' ListCompleted is raised only on this path. ListLineAvailable is raised by List itself and
      ' so fires for every overload.
      Return BeginList(pathName, stateObject, AddressOf ListAsyncCallback)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to list the contents of a remote directory.
    ''' </summary>
    ''' <param name="pathName">The name of the remote directory to be listed.</param>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <param name="asyncCallback">The AsyncCallback delegate.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to list a remote directory.</returns>
    Public Function BeginList(ByVal pathName As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
      Dim listCallback As New ListCallback(AddressOf List)
      Return listCallback.BeginInvoke(pathName, asyncCallback, stateObject)
    End Function

    ''' <summary>
    ''' Operation complete method for an asynchronous list directory operation.
    ''' </summary>
    ''' <param name="asyncResult">An IAsyncResult that references the asynchronous list directory operation.</param>
    ''' <seealso cref="BeginList(String, Object, AsyncCallback)"/>
    Private Sub ListAsyncCallback(ByVal asyncResult As IAsyncResult)
      OnListCompleted(asyncResult)
    End Sub

#End Region

#Region " Make Directory Methods "

    ''' <summary>
    ''' Begins an asynchronous operation to make a remote directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified name of the remote path to be made.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to make a directory.</returns>
    Public Function BeginMake(ByVal pathName As String) As IAsyncResult
      Return BeginMake(pathName, Nothing)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to make a remote directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified name of the remote path to be made.</param>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to make a directory.</returns>
    Public Function BeginMake(ByVal pathName As String, ByVal stateObject As Object) As IAsyncResult
      ' As with BeginChange, passing a caller's callback to the overload below means MakeCompleted
      ' is not raised.
      Return BeginMake(pathName, stateObject, AddressOf MakeAsyncCallback)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to make a remote directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified name of the remote path to be made.</param>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <param name="asyncCallback">The AsyncCallback delegate.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to make a directory.</returns>
    Public Function BeginMake(ByVal pathName As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
      Dim makeCallback As New MakeCallback(AddressOf Make)
      Return makeCallback.BeginInvoke(pathName, asyncCallback, stateObject)
    End Function

    ''' <summary>
    ''' Operation complete method for an asynchronous make directory operation.
    ''' </summary>
    ''' <param name="asyncResult">An IAsyncResult that references the asynchronous make directory operation.</param>
    ''' <seealso cref="BeginMake(String, Object, AsyncCallback)"/>
    Private Sub MakeAsyncCallback(ByVal asyncResult As IAsyncResult)
      OnMakeCompleted(asyncResult)
    End Sub

#End Region

#Region " Remove Directory Methods "

    ''' <summary>
    ''' Begins an asynchronous operation to remove a remote directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified name of the remote path to be removed.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to remove a directory.</returns>
    Public Function BeginRemove(ByVal pathName As String) As IAsyncResult
      Return BeginRemove(pathName, Nothing)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to remove a remote directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified name of the remote path to be removed.</param>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to remove a directory.</returns>
    Public Function BeginRemove(ByVal pathName As String, ByVal stateObject As Object) As IAsyncResult
      ' As with BeginChange, passing a caller's callback to the overload below means
      ' RemoveCompleted is not raised.
      Return BeginRemove(pathName, stateObject, AddressOf RemoveAsyncCallback)
    End Function

    ''' <summary>
    ''' Begins an asynchronous operation to remove a remote directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified name of the remote path to be removed.</param>
    ''' <param name="stateObject">An object that contains the state information associated with the asynchronous operation.</param>
    ''' <param name="asyncCallback">The AsyncCallback delegate.</param>
    ''' <returns>An IAsyncResult that represents an asynchronous operation to remove a directory.</returns>
    Public Function BeginRemove(ByVal pathName As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult
      Dim removeCallback As New RemoveCallback(AddressOf Remove)
      Return removeCallback.BeginInvoke(pathName, asyncCallback, stateObject)
    End Function

    ''' <summary>
    ''' Operation complete method for an asynchronous remove directory operation.
    ''' </summary>
    ''' <param name="asyncResult">An IAsyncResult that references the asynchronous remove directory operation.</param>
    ''' <seealso cref="BeginRemove(String, Object, AsyncCallback)"/>
    Private Sub RemoveAsyncCallback(ByVal asyncResult As IAsyncResult)
      OnRemoveCompleted(asyncResult)
    End Sub

#End Region

#End Region

#Region " EndMethods "

    ''' <summary>
    ''' Blocks until the pending asynchronous change working directory operation has completed.
    ''' </summary>
    ''' <param name="asyncResult">The IAsyncResult returned by a call to BeginChange.</param>
    Public Sub EndChange(ByVal asyncResult As IAsyncResult)
      ' The cast needs the IAsyncResult returned by BeginChange. A result from another Begin
      ' method fails with InvalidCastException at the delegate cast. EndInvoke rethrows any
      ' exception Change raised, including FtpException.
      Dim changeCallback As ChangeCallback = _
        CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, ChangeCallback)
      changeCallback.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Blocks until the pending asynchronous change to parent directory operation has completed.
    ''' </summary>
    ''' <param name="asyncResult">The IAsyncResult returned by a call to BeginChangeToParent.</param>
    Public Sub EndChangeToParent(ByVal asyncResult As IAsyncResult)
      Dim changeToParentCallback As ChangeToParentCallback = _
        CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, ChangeToParentCallback)
      changeToParentCallback.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Blocks until the pending asynchronous get current directory operation has completed and returns the current directory.
    ''' </summary>
    ''' <param name="asyncResult">The IAsyncResult returned by a call to BeginGetCurrent.</param>
    ''' <returns>The current working directory for the client's remote session.</returns>
    Public Function EndGetCurrent(ByVal asyncResult As IAsyncResult) As String
      Dim getCurrentCallback As GetCurrentCallback = _
        CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, GetCurrentCallback)
      ' Returns the string GetCurrent produced, or rethrows its exception.
      Return getCurrentCallback.EndInvoke(asyncResult)
    End Function

    ''' <summary>
    ''' Blocks until the pending asynchronous list directory operation has completed and returns the result of the list remote directory.
    ''' </summary>
    ''' <param name="asyncResult">The IAsyncResult returned by the call to BeginList.</param>
    Public Function EndList(ByVal asyncResult As IAsyncResult) As String()
      Dim listCallback As ListCallback = _
        CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, ListCallback)
      ' Returns the same lines that were already delivered one by one through ListLineAvailable.
      Return listCallback.EndInvoke(asyncResult)
    End Function

    ''' <summary>
    ''' Blocks until the pending asynchronous make directory operation has completed.
    ''' </summary>
    ''' <param name="asyncResult">The IAsyncResult returned by a call to BeginMake.</param>
    Public Sub EndMake(ByVal asyncResult As IAsyncResult)
      Dim makeCallback As MakeCallback = _
        CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, MakeCallback)
      makeCallback.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Blocks until the pending asynchronous remove directory operation has completed.
    ''' </summary>
    ''' <param name="asyncResult">The IAsyncResult returned by a call to BeginRemove.</param>
    Public Sub EndRemove(ByVal asyncResult As IAsyncResult)
      Dim removeCallback As RemoveCallback = _
        CType(CType(asyncResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, RemoveCallback)
      removeCallback.EndInvoke(asyncResult)
    End Sub

#End Region

#Region " Synchronous Methods "

    ''' <summary>
    ''' Queries whether a remote FTP resource exists.
    ''' </summary>
    ''' <param name="pathName">The name of the remote resource to query for existence.</param>
    ''' <returns>True if the remote FTP resource exists; false otherwise.</returns>
    ''' <remarks>
    ''' The exists methods works by attempting to list the specified remote resource.
    ''' </remarks>
    Public Function Exists(ByVal pathName As String) As Boolean
      ' Kept apart from the return value so the Finally trace reports the actual outcome.
      Dim returnValue As Boolean = False
      Try

        ' Existence is tested by listing the parent folder and matching the last path segment by
        ' name. For "/pub/docs/readme.txt" the folder "/pub/docs" is listed and "readme.txt" is
        ' looked for. For "/readme" the parent is "/", and for a bare "readme" Nothing is passed
        ' as the path. A listing the server rejects throws instead of returning False.
        Ftp.TraceEntry(className, "Exists", pathName)

        '
        ' list the remote directory in which the resource may exist
        '
        Dim listLines() As String = List(GetParentDirectory(pathName))

        '
        ' parse the list lines
        '
        Dim directoryListItems() As DirectoryListItem = DirectoryListParser.ParseDirectoryList(listLines)
        Dim fileName As String = GetRelativeDirectory(pathName)

        '
        ' check if item exists
        '
        For Each directoryListItem As DirectoryListItem In directoryListItems
          ' Compared against the name as parsed from each listing line, so files and folders both
          ' count.
          If directoryListItem.Name = fileName Then
            returnValue = True
            Return True
          End If
        Next

        ' Also reached when the listing is empty.
        Return False

      Catch exception As Exception
        Ftp.Trace(exception)
        Throw (exception)
      Finally
        Ftp.TraceExit(className, "Exists", returnValue)
      End Try
    End Function

    ''' <summary>
    ''' Change the working directory for the client's remote session to relative directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified path of the directory to change to.</param>
    ''' <seealso cref="BeginChange(String)"/>
    ''' <seealso cref="BeginChange(String, Object)"/>
    ''' <seealso cref="BeginChange(String, Object, AsyncCallback)"/>
    ''' <seealso cref="EndChange(IAsyncResult)"/>
    Public Sub Change(ByVal pathName As String)

      Try

        ' One command gets one reply. Any reply that is not a positive completion becomes an
        ' FtpException carrying that reply.
        Ftp.TraceEntry(className, "Change", pathName)

        Dim changeWorkingDirectoryCommand As New ChangeWorkingDirectoryCommand
        changeWorkingDirectoryCommand.PathName = pathName
        ' Replies are matched to commands only by their order on the shared command connection, so
        ' every Send here is followed by exactly one Receive.
        ftpClient.FtpCommandConnection.Send(changeWorkingDirectoryCommand)

        Dim changeWorkingDirectoryReply As FtpCommandReply = ftpClient.FtpCommandConnection.Receive()
        If Not changeWorkingDirectoryReply.IsPositiveCompletionReply() Then
          Dim message As String = "Change working directory failed - " & changeWorkingDirectoryReply.ToString()
          Ftp.Trace(message)
          Throw (New FtpException(message, changeWorkingDirectoryReply))
        End If

      Catch exception As Exception
        ' Every failure is traced and rethrown, to the caller or to EndChange.
        Ftp.Trace(exception)
        Throw (exception)
      Finally
        Ftp.TraceExit(className, "Change")
      End Try

    End Sub

    ''' <summary>
    ''' Change the client's remote session to the parent of the current working directory.
    ''' </summary>
    ''' <seealso cref="BeginChangeToParent()"/>
    ''' <seealso cref="BeginChangeToParent(Object)"/>
    ''' <seealso cref="BeginChangeToParent(Object, AsyncCallback)"/>
    ''' <seealso cref="EndChangeToParent(IAsyncResult)"/>
    ''' <remarks>
    ''' The method takes no arguments because all RFC 959 FTP servers are required to support the interpretation of the pathname ".." 
    ''' as the parent of the current directory. The parent of the root directory is the root directory itself. 
    ''' The reply codes for this command are identical to reply codes for the Change Working Directory (CWD) command.
    ''' </remarks>
    Public Sub ChangeToParent()

      Try

        Ftp.TraceEntry(className, "ChangeToParent")

        ' No path is sent, because the server resolves the parent from its own current directory.
        Dim changeToParentDirectoryCommand As New ChangeToParentDirectoryCommand
        ftpClient.FtpCommandConnection.Send(changeToParentDirectoryCommand)

        Dim changeToParentDirectoryReply As FtpCommandReply = ftpClient.FtpCommandConnection.Receive()
        If Not changeToParentDirectoryReply.IsPositiveCompletionReply() Then
          Dim message As String = "Change to parent directory failed - " & changeToParentDirectoryReply.ToString()
          Ftp.Trace(message)
          Throw (New FtpException(message, changeToParentDirectoryReply))
        End If

      Catch exception As Exception
        Ftp.Trace(exception)
        Throw (exception)
      Finally
        Ftp.TraceExit(className, "ChangeToParent")
      End Try

    End Sub

    ''' <summary>
    ''' Get the current working directory for the client's remote session.
    ''' </summary>
    ''' <seealso cref="BeginGetCurrent()"/>
    ''' <seealso cref="BeginGetCurrent(Object)"/>
    ''' <seealso cref="BeginGetCurrent(Object, AsyncCallback)"/>
    ''' <seealso cref="EndGetCurrent(IAsyncResult)"/>
    Public Function GetCurrent() As String
      ' Declared outside the Try so the Finally trace shows the path, or Nothing when the call
      ' fails.
      Dim current As String = Nothing
      Try

        Ftp.TraceEntry(className, "GetCurrent")

        Dim printWorkingDirectoryCommand As New PrintWorkingDirectoryCommand
        ftpClient.FtpCommandConnection.Send(printWorkingDirectoryCommand)

        Dim printWorkingDirectoryReply As FtpCommandReply = ftpClient.FtpCommandConnection.Receive()
        If Not printWorkingDirectoryReply.IsPositiveCompletionReply() Then
          Dim message As String = "Get current directory failed - " & printWorkingDirectoryReply.ToString()
          Ftp.Trace(message)
          Throw (New FtpException(message, printWorkingDirectoryReply))
        End If

        ' get contents of double-quotes
        Dim fullDirectoryName As New Regex("(?<="").*(?="")")
        ' The pattern captures everything between the first and the last double quote, greedily.
        ' The reply text "/home/ftp" is current directory yields /home/ftp. Doubled quotes inside
        ' the name are left as they are. An empty pair "" yields an empty string, and a reply with
        ' no pair of quotes throws below.
        Dim match As Match = fullDirectoryName.Match(printWorkingDirectoryReply.Text)
        If Not match.Success Then
          Dim message As String = "Badly formed current directory response - " & printWorkingDirectoryReply.ToString()
          Ftp.Trace(message)
          Throw (New FtpException(message, printWorkingDirectoryReply))
        End If

        current = match.Value
        Return current

      Catch exception As Exception
        Ftp.Trace(exception)
        Throw (exception)
      Finally
        Ftp.TraceExit(className, "GetCurrent", current)
      End Try
    End Function

    ''' <summary>
    ''' List the contents of a remote directory.
    ''' </summary>
    ''' <param name="pathName">The name of the remote directory to be listed.</param>
    ''' <seealso cref="BeginList(String)"/>
    ''' <seealso cref="BeginList(String, Object)"/>
    ''' <seealso cref="BeginList(String, Object, AsyncCallback)"/>
    ''' <seealso cref="EndList(IAsyncResult)"/>
    Public Function List(ByVal pathName As String) As String()
      Dim listLines() As String = Nothing
      Try

        Ftp.TraceEntry(className, "List", pathName)

        ' In FTP the data channel must be set up before the transfer command, because the listing
        ' travels over it and not over the command connection.
        ftpClient.FtpCommandConnection.OpenDataConnection(ftpClient.FtpDataConnection, ftpClient.DataConnectionType)

        Dim listItems As New ArrayList

        Dim listCommand As New ListCommand
        listCommand.PathName = pathName
        ftpClient.FtpCommandConnection.Send(listCommand)

        Dim listReply As FtpCommandReply = ftpClient.FtpCommandConnection.Receive()

        ' The first reply must be preliminary, announcing the transfer. A failure here still
        ' reaches the Finally, which disconnects the data connection opened above.
        If Not listReply.IsPositivePreliminaryReply() Then
          Dim message As String = "Failed to list directory - " & listReply.ToString()
          Ftp.Trace(message)
          Throw (New FtpException(message, listReply))
        End If

        Dim readException As Exception = Nothing

        Dim listLine As String = Nothing
        Try
          ' Accept is called only after the server has agreed to send the listing.
          ftpClient.FtpDataConnection.Accept()
          ' Lines are decoded with the system ANSI code page and read until the server closes the
          ' data stream.
          Dim streamreader As New IO.StreamReader(ftpClient.FtpDataConnection.Stream, System.Text.Encoding.Default)
          listLine = streamreader.ReadLine()
          While listLine IsNot Nothing
            If Ftp.TraceEnabled Then Ftp.Trace("List line: " & listLine)
            listItems.Add(listLine)
            ' Handlers see each line as it arrives, before List returns. With a
            ' SynchronizingObject they are only queued, so they may run after List has returned.
            OnListLineAvailable(listLine)
            listLine = streamreader.ReadLine()
          End While
          ftpClient.FtpDataConnection.Disconnect()
        Catch exception As Exception
          ' A read failure is held, not thrown, so the final reply below is still received.
          ' Otherwise that reply would stay unread and be taken as the answer to the next command.
          readException = exception
        End Try

        ' The second reply closes the transfer. If it is negative, its FtpException is thrown and
        ' any held read exception is dropped.
        listReply = ftpClient.FtpCommandConnection.Receive()
        If Not listReply.IsPositiveCompletionReply() Then
          Dim message As String = "Failed to list directory - " & listReply.ToString()
          Ftp.Trace(message)
          Throw (New FtpException(message, listReply))
        End If

        If readException IsNot Nothing Then
          Throw readException
        End If

        ' Lines keep the server's order and text, with no trimming or parsing.
        listLines = CType(listItems.ToArray(GetType(String)), String())

        Return listLines

      Catch exception As Exception
        Ftp.Trace(exception)
        Throw (exception)
      Finally
        ' This also runs after the disconnect inside the read block, so a successful listing
        ' disconnects twice, and Disconnect must tolerate a repeated call.
        ftpClient.FtpDataConnection.Disconnect()
        Ftp.TraceExit(className, "List")
      End Try
    End Function

    ''' <summary>
    ''' Make a remote directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified name of the remote path to be made.</param>
    ''' <seealso cref="BeginMake(String)"/>
    ''' <seealso cref="BeginMake(String, Object)"/>
    ''' <seealso cref="BeginMake(String, Object, AsyncCallback)"/>
    ''' <seealso cref="EndMake(IAsyncResult)"/>
    Public Sub Make(ByVal pathName As String)

      Try

        Ftp.TraceEntry(className, "Make", pathName)

        Dim makeDirectoryCommand As New MakeDirectoryCommand
        makeDirectoryCommand.PathName = pathName
        ' The path is sent as given, without any normalisation.
        ftpClient.FtpCommandConnection.Send(makeDirectoryCommand)

        Dim makeDirectoryReply As FtpCommandReply = ftpClient.FtpCommandConnection.Receive()
        If Not makeDirectoryReply.IsPositiveCompletionReply() Then
          Dim message As String = "Make directory failed - " & makeDirectoryReply.ToString()
          Ftp.Trace(message)
          Throw (New FtpException(message, makeDirectoryReply))
        End If

      Catch exception As Exception
        Ftp.Trace(exception)
        Throw (exception)
      Finally
        Ftp.TraceExit(className, "Make")
      End Try

    End Sub

    ''' <summary>
    ''' Remove a remote directory.
    ''' </summary>
    ''' <param name="pathName">The fully qualified name of the remote path to be removed.</param>
    ''' <seealso cref="BeginRemove(String)"/>
    ''' <seealso cref="BeginRemove(String, Object)"/>
    ''' <seealso cref="BeginRemove(String, Object, AsyncCallback)"/>
    ''' <seealso cref="EndRemove(IAsyncResult)"/>
    Public Sub Remove(ByVal pathName As String)

      Try

        Ftp.TraceEntry(className, "Remove", pathName)

        Dim removeDirectoryCommand As New RemoveDirectoryCommand
        removeDirectoryCommand.PathName = pathName
        ' The path is sent as given, and a failing reply is reported through FtpException just as
        ' in Make.
        ftpClient.FtpCommandConnection.Send(removeDirectoryCommand)

        Dim removeDirectoryReply As FtpCommandReply = ftpClient.FtpCommandConnection.Receive()
        If Not removeDirectoryReply.IsPositiveCompletionReply() Then
          Dim message As String = "Remove directory failed - " & removeDirectoryReply.ToString()
          Ftp.Trace(message)
          Throw (New FtpException(message, removeDirectoryReply))
        End If

      Catch exception As Exception
        Ftp.Trace(exception)
        Throw (exception)
      Finally
        Ftp.TraceExit(className, "Remove")
      End Try

    End Sub

#End Region

#Region " Event Raising Methods "

    ''' <summary>
    ''' Raises the ChangeCompleted event.
    ''' </summary>
    ''' <param name="asyncResult">The asynchronous result of the completed operation.</param>
    Private Sub OnChangeCompleted(ByVal asyncResult As IAsyncResult)
      ' The backing field is checked first, so no event arguments are built when nothing is
      ' subscribed. With a SynchronizingObject the handler is posted with BeginInvoke and this
      ' method does not wait for it. Otherwise it runs on the worker thread that finished the
      ' operation.
      If ChangeCompletedEvent IsNot Nothing Then
        If ftpClient.SynchronizingObject IsNot Nothing Then
          ftpClient.SynchronizingObject.BeginInvoke(ChangeCompletedEvent, New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)})
        Else
          RaiseEvent ChangeCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
        End If
      End If
    End Sub

    ''' <summary>
    ''' Raises the ChangeToParentCompleted event.
    ''' </summary>
    ''' <param name="asyncResult">The asynchronous result of the completed operation.</param>
    Private Sub OnChangeToParentCompleted(ByVal asyncResult As IAsyncResult)
      If ChangeToParentCompletedEvent IsNot Nothing Then
        If ftpClient.SynchronizingObject IsNot Nothing Then
          ftpClient.SynchronizingObject.BeginInvoke(ChangeToParentCompletedEvent, New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)})
        Else
          RaiseEvent ChangeToParentCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
        End If
      End If
    End Sub

    ''' <summary>
    ''' Raises the GetCurrentCompleted event.
    ''' </summary>
    ''' <param name="asyncResult">The asynchronous result of the completed operation.</param>
    Private Sub OnGetCurrentCompleted(ByVal asyncResult As IAsyncResult)
      If GetCurrentCompletedEvent IsNot Nothing Then
        If ftpClient.SynchronizingObject IsNot Nothing Then
          ftpClient.SynchronizingObject.BeginInvoke(GetCurrentCompletedEvent, New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)})
        Else
          RaiseEvent GetCurrentCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
        End If
      End If
    End Sub

    ''' <summary>
    ''' Raises the ListCompleted event.
    ''' </summary>
    ''' <param name="asyncResult">The asynchronous result of the completed operation.</param>
    Private Sub OnListCompleted(ByVal asyncResult As IAsyncResult)
      If ListCompletedEvent IsNot Nothing Then
        If ftpClient.SynchronizingObject IsNot Nothing Then
          ftpClient.SynchronizingObject.BeginInvoke(ListCompletedEvent, New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)})
        Else
          RaiseEvent ListCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
        End If
      End If
    End Sub

    ''' <summary>
    ''' Raises the ListLineAvailable event.
    ''' </summary>
    ''' <param name="listLine">The list line read from the data connection.</param>
    Private Sub OnListLineAvailable(ByVal listLine As String)
      ' This runs on whichever thread executes List, which is the caller's own thread for a
      ' blocking List.
      If ListLineAvailableEvent IsNot Nothing Then
        If ftpClient.SynchronizingObject IsNot Nothing Then
          ftpClient.SynchronizingObject.BeginInvoke(ListLineAvailableEvent, New Object() {Me, New ListLineAvailableEventArgs(listLine)})
        Else
          RaiseEvent ListLineAvailable(Me, New ListLineAvailableEventArgs(listLine))
        End If
      End If
    End Sub

    ''' <summary>
    ''' Raises the MakeCompleted event.
    ''' </summary>
    ''' <param name="asyncResult">The asynchronous result of the completed operation.</param>
    Private Sub OnMakeCompleted(ByVal asyncResult As IAsyncResult)
      If MakeCompletedEvent IsNot Nothing Then
        If ftpClient.SynchronizingObject IsNot Nothing Then
          ftpClient.SynchronizingObject.BeginInvoke(MakeCompletedEvent, New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)})
        Else
          RaiseEvent MakeCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
        End If
      End If
    End Sub

    ''' <summary>
    ''' Raises the RemoveCompleted event.
    ''' </summary>
    ''' <param name="asyncResult">The asynchronous result of the completed operation.</param>
    Private Sub OnRemoveCompleted(ByVal asyncResult As IAsyncResult)
      If RemoveCompletedEvent IsNot Nothing Then
        If ftpClient.SynchronizingObject IsNot Nothing Then
          ftpClient.SynchronizingObject.BeginInvoke(RemoveCompletedEvent, New Object() {Me, New FtpOperationCompletedEventArgs(asyncResult)})
        Else
          RaiseEvent RemoveCompleted(Me, New FtpOperationCompletedEventArgs(asyncResult))
        End If
      End If
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' A trailing slash is dropped first, so "/pub/docs/" gives "/pub", the same as "/pub/docs". A
    ''' name with no slash gives Nothing, and a name directly under the root gives "/". A null
    ''' pathName throws NullReferenceException.
    ''' </summary>
    Private Function GetParentDirectory(ByVal pathName As String) As String

      If pathName.EndsWith("/") Then
        pathName = pathName.Substring(0, pathName.Length - 1)
      End If

      Dim separatorIndex As Integer = pathName.LastIndexOf("/"c)
      Select Case separatorIndex
        Case -1
          Return Nothing
        Case 0
          ' An index of 0 means the only slash is the root one, as in "/readme".
          Return "/"
        Case Else
          Return pathName.Substring(0, separatorIndex)
      End Select

    End Function

    ''' <summary>
    ''' A trailing slash is dropped first, then the text after the last slash is returned, so
    ''' "/pub/docs/readme.txt" gives "readme.txt" and "/pub/docs/" gives "docs". A name
    ''' with no slash is returned whole.
    ''' </summary>
    Private Function GetRelativeDirectory(ByVal pathName As String) As String

      If pathName.EndsWith("/") Then
        pathName = pathName.Substring(0, pathName.Length - 1)
      End If

      Dim separatorIndex As Integer = pathName.LastIndexOf("/"c)
      Select Case separatorIndex
        Case -1
          Return pathName
        Case Else
          Return pathName.Substring(separatorIndex + 1)
      End Select

    End Function

#End Region

#End Region

#Region " Fields "

    ''' <summary>
    ''' Set once in the constructor and shared by every operation.
    ''' </summary>
    Private ftpClient As FtpClient

#End Region

  End Class

End Namespace

' Wraps an FtpClient in a designer-friendly Component. Server, port, user name, password and
' transfer mode are kept in fields and handed to the client at connect time, while timeouts, data
' connection type and the synchronizing object are forwarded straight to the client. Transfers go
' to the client's RemoteFile in both blocking and Begin/End forms. Events from the client and its
' RemoteFile are subscribed in the constructor, re-raised from this component, and unsubscribed in
' Dispose before the client is disposed. StoreCommand builds the STOR command.
Imports System
Imports System.IO
Imports System.Net.Sockets
Imports System.ComponentModel
Imports System.Drawing

Imports MimeVex.Web.UI.Ftp
Imports Commands = MimeVex.Web.UI.Ftp.Commands

Namespace Web.UI.Ftp
    ''' <summary>
    ''' Carries one line of text for a listing event. The constructor is Friend, so only code in
    ''' this assembly can create it.
    ''' </summary>
    Public Class ListLineAvailableEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal listLine As String)
            Me.m_listLine = listLine
        End Sub

        Public ReadOnly Property ListLine() As String

            Get
                Return Me.m_listLine
            End Get
        End Property

#Region "Member Variables"

        Private m_listLine As String

#End Region
    End Class

    ''' <summary>
    ''' Gives completion handlers the IAsyncResult of a finished asynchronous operation, so a
    ''' handler can compare it with the value a Begin call returned.
    ''' </summary>
    Public Class FtpOperationCompletedEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal asyncResult As IAsyncResult)
            Me.m_asyncResult = asyncResult
        End Sub

        Public ReadOnly Property AsyncResult() As IAsyncResult
            Get
                Return Me.m_asyncResult
            End Get
        End Property

#Region "Member Variables"

        Private m_asyncResult As IAsyncResult
#End Region
    End Class
    ''' <summary>
    ''' The toolbox icon is loaded as the resource Ico.FtpClientComponent.bmp from the assembly that
    ''' defines WebControl.
    ''' </summary>
    <ToolboxBitmapAttribute(GetType(WebControl), "Ico.FtpClientComponent.bmp")> _
    Public Class FtpClientComponent
        Inherits System.ComponentModel.Component


        ''' <summary>
        ''' Field initializers have already created m_ftpClient when this body runs, so each
        ''' component subscribes to its own client. The six subscriptions here must match the six
        ''' removals in Dispose, or handlers stay attached to the client.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            AddHandler Me.m_ftpClient.ConnectCompleted, AddressOf Me.OnConnectCompleted
            AddHandler Me.m_ftpClient.CommandTraced, AddressOf Me.OnCommandTraced
            AddHandler Me.m_ftpClient.RemoteFile.DataTransferred, AddressOf Me.OnDataTransferred
            AddHandler Me.m_ftpClient.RemoteFile.UploadCompleted, AddressOf Me.OnUploadCompleted
            AddHandler Me.m_ftpClient.RemoteFile.DownloadCompleted, AddressOf Me.OnDownloadCompleted
            AddHandler Me.m_ftpClient.AbortCompleted, AddressOf Me.OnAbortCompleted
        End Sub

        Public Sub Abort()
            Me.m_ftpClient.Abort()
        End Sub

        ''' <summary>
        ''' The BeginAbort overloads differ only in the optional state object and callback they pass
        ''' to the client.
        ''' </summary>
        Public Function BeginAbort() As IAsyncResult
            Return Me.m_ftpClient.BeginAbort()
        End Function

        Public Function BeginAbort(ByVal stateObject As Object) As IAsyncResult
            Return Me.m_ftpClient.BeginAbort(stateObject)
        End Function

        Public Function BeginAbort(ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult

            Return Me.m_ftpClient.BeginAbort(stateObject, asyncCallback)
        End Function

        ''' <summary>
        ''' Server, port, user name and password are read from the fields at call time, so later
        ''' changes affect only the next connect. Unlike Connect, this path does not set
        ''' TransferMode here; EndConnect does.
        ''' </summary>
        Public Function BeginConnect() As IAsyncResult
            Return Me.m_ftpClient.BeginConnect(Me.m_serverAddress, Me.m_port, Me.m_userName, Me.m_password)
        End Function

        Public Function BeginConnect(ByVal stateObject As Object) As IAsyncResult
            Return Me.m_ftpClient.BeginConnect(Me.m_serverAddress, Me.m_port, Me.m_userName, Me.m_password, stateObject)
        End Function

        Public Function BeginConnect(ByVal stateObject As Object, _
            ByVal asyncCallback As AsyncCallback) As IAsyncResult
            Return Me.m_ftpClient.BeginConnect(Me.m_serverAddress, Me.m_port, Me.m_userName, Me.m_password, stateObject, asyncCallback)
        End Function

        ''' <summary>
        ''' Stream and path-name forms differ only in which RemoteFile overload they reach. The
        ''' transfer mode in effect is whatever Connect or EndConnect last copied to RemoteFile.
        ''' </summary>
        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationData As Stream) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginDownload(sourcePathName, destinationData)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationPathName As String) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginDownload(sourcePathName, destinationPathName)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationData As Stream, ByVal stateObject As Object) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginDownload(sourcePathName, destinationData, stateObject)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, ByVal stateObject As Object) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginDownload(sourcePathName, destinationPathName, stateObject)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationData As Stream, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginDownload(sourcePathName, destinationData, stateObject, asyncCallback)
        End Function

        Public Function BeginDownload(ByVal sourcePathName As String, ByVal destinationPathName As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginDownload(sourcePathName, destinationPathName, stateObject, asyncCallback)
        End Function

        ''' <summary>
        ''' The upload overloads mirror the download ones, with source and destination swapped.
        ''' </summary>
        Public Function BeginUpload(ByVal sourceData As Stream, ByVal destinationPathName As String) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginUpload(sourceData, destinationPathName)
        End Function

        Public Function BeginUpload(ByVal sourcePathName As String, ByVal destinationPathName As String) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginUpload(sourcePathName, destinationPathName)
        End Function

        Public Function BeginUpload(ByVal sourceData As Stream, ByVal destinationPathName As String, ByVal stateObject As Object) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginUpload(sourceData, destinationPathName, stateObject)
        End Function

        Public Function BeginUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, ByVal stateObject As Object) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginUpload(sourcePathName, destinationPathName, stateObject)
        End Function

        Public Function BeginUpload(ByVal sourceData As Stream, ByVal destinationPathName As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginUpload(sourceData, destinationPathName, stateObject, asyncCallback)
        End Function

        Public Function BeginUpload(ByVal sourcePathName As String, ByVal destinationPathName As String, ByVal stateObject As Object, ByVal asyncCallback As AsyncCallback) As IAsyncResult

            Return Me.m_ftpClient.RemoteFile.BeginUpload(sourcePathName, destinationPathName, stateObject, asyncCallback)
        End Function


        ''' <summary>
        ''' Connects in a blocking call using the stored settings. The transfer mode is set on
        ''' RemoteFile only after the client's Connect returns, so if that call throws, the mode is
        ''' left as it was.
        ''' </summary>
        Public Sub Connect()
            Me.m_ftpClient.Connect(Me.m_serverAddress, Me.m_port, Me.m_userName, Me.m_password)
            Me.m_ftpClient.RemoteFile.TransferMode = Me.m_transferMode
        End Sub


        ''' <summary>
        ''' Only the client disconnects; the stored settings remain, so Connect can be called again
        ''' with the same values.
        ''' </summary>
        Public Sub Disconnect()
            Me.m_ftpClient.Disconnect()
        End Sub

        ''' <summary>
        ''' When disposing is True, handlers are removed before the client is disposed, so nothing
        ''' the client raises afterwards reaches this component. When False, as on the finalizer
        ''' path, the client is left alone and only the base is disposed.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            If disposing Then
                RemoveHandler Me.m_ftpClient.ConnectCompleted, AddressOf Me.OnConnectCompleted
                RemoveHandler Me.m_ftpClient.CommandTraced, AddressOf Me.OnCommandTraced
                RemoveHandler Me.m_ftpClient.RemoteFile.DataTransferred, AddressOf Me.OnDataTransferred
                RemoveHandler Me.m_ftpClient.RemoteFile.UploadCompleted, AddressOf Me.OnUploadCompleted
                RemoveHandler Me.m_ftpClient.RemoteFile.DownloadCompleted, AddressOf Me.OnDownloadCompleted
                RemoveHandler Me.m_ftpClient.AbortCompleted, AddressOf Me.OnAbortCompleted

                Me.m_ftpClient.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public Sub Download(ByVal sourcePathName As String, _
            ByVal destinationData As Stream)

            Me.m_ftpClient.RemoteFile.Download(sourcePathName, destinationData)
        End Sub

        Public Sub Download(ByVal sourcePathName As String, ByVal destinationPathName As String)
            Me.m_ftpClient.RemoteFile.Download(sourcePathName, destinationPathName)
        End Sub


        Public Sub EndAbort(ByVal asyncResult As IAsyncResult)
            Me.m_ftpClient.EndAbort(asyncResult)
        End Sub


        ''' <summary>
        ''' Completes a BeginConnect and then applies the stored TransferMode. A caller who ends the
        ''' connect on the FtpClient property directly skips that step.
        ''' </summary>
        Public Sub EndConnect(ByVal asyncResult As IAsyncResult)
            Me.m_ftpClient.EndConnect(asyncResult)
            Me.m_ftpClient.RemoteFile.TransferMode = Me.m_transferMode
        End Sub


        Public Sub EndDownload(ByVal asyncResult As IAsyncResult)

            Me.m_ftpClient.RemoteFile.EndDownload(asyncResult)
        End Sub

        ''' <summary>
        ''' Returns the string from RemoteFile.EndUpload unchanged, as the blocking Upload does for
        ''' its form.
        ''' </summary>
        Public Function EndUpload(ByVal asyncResult As IAsyncResult) As String

            Return Me.m_ftpClient.RemoteFile.EndUpload(asyncResult)
        End Function

        ''' <summary>
        ''' Each On handler re-raises the matching event with the inner sender and arguments
        ''' unchanged, so subscribers see the original sender, not this component. With no
        ''' subscribers, RaiseEvent does nothing.
        ''' </summary>
        Private Sub OnAbortCompleted(ByVal sender As Object, ByVal e As FtpOperationCompletedEventArgs)
            RaiseEvent AbortCompleted(sender, e)
        End Sub

        Private Sub OnCommandTraced(ByVal sender As Object, ByVal e As CommandTracedEventArgs)
            RaiseEvent CommandTraced(sender, e)
        End Sub

        Private Sub OnConnectCompleted(ByVal sender As Object, ByVal e As FtpOperationCompletedEventArgs)
            RaiseEvent ConnectCompleted(sender, e)
        End Sub

        Private Sub OnDataTransferred(ByVal sender As Object, ByVal e As DataTransferredEventArgs)
            RaiseEvent DataTransferred(sender, e)
        End Sub

        Private Sub OnDownloadCompleted(ByVal sender As Object, ByVal e As FtpOperationCompletedEventArgs)
            RaiseEvent DownloadCompleted(sender, e)
        End Sub

        Private Sub OnUploadCompleted(ByVal sender As Object, ByVal e As FtpOperationCompletedEventArgs)
            RaiseEvent UploadCompleted(sender, e)
        End Sub

        Public Function Upload(ByVal sourceData As Stream, ByVal destinationPathName As String) As String

            Return Me.m_ftpClient.RemoteFile.Upload(sourceData, destinationPathName)
        End Function

        Public Function Upload(ByVal sourcePathName As String, ByVal destinationPathName As String) As String

            Return Me.m_ftpClient.RemoteFile.Upload(sourcePathName, destinationPathName)
        End Function

        ''' <summary>
        ''' DefaultValueAttribute only tells the designer which value counts as the default; the
        ''' real starting value is whatever the client holds, because the getter reads it from
        ''' there.
        ''' </summary>
        <CategoryAttribute("Timeouts"), _
        DescriptionAttribute("The number of milliseconds to wait for the command response from the server."), _
        DefaultValueAttribute(60000)> _
        Public Property CommandReceiveTimeout() As Integer

            Get
                Return Me.m_ftpClient.CommandReceiveTimeout
            End Get

            Set(ByVal value As Integer)
                Me.m_ftpClient.CommandReceiveTimeout = value
            End Set
        End Property

        <CategoryAttribute("Timeouts"), _
        DescriptionAttribute("The number of milliseconds to wait for the command request to be sent to the server."), _
        DefaultValueAttribute(60000)> _
        Public Property CommandSendTimeout() As Integer

            Get
                Return Me.m_ftpClient.CommandSendTimeout
            End Get

            Set(ByVal value As Integer)
                Me.m_ftpClient.CommandSendTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Read live from the client and hidden from the property grid by Browsable(False).
        ''' </summary>
        <BrowsableAttribute(False)> _
        Public ReadOnly Property Connected() As Boolean

            Get
                Return Me.m_ftpClient.Connected
            End Get
        End Property
        ''' <summary>
        ''' Stored on the client rather than in a field here, so, unlike the connection settings, a
        ''' change reaches the client object at once without a connect.
        ''' </summary>
        <CategoryAttribute("Data Connection"), _
        DefaultValueAttribute(DataConnectionType.Auto), _
        DescriptionAttribute("The data connection type - PORT, PASV or automatic.")> _
        Public Property DataConnectionType() As DataConnectionType

            Get
                Return Me.m_ftpClient.DataConnectionType
            End Get

            Set(ByVal value As DataConnectionType)
                Me.m_ftpClient.DataConnectionType = value
            End Set
        End Property

        ''' <summary>
        ''' Like the command timeouts, the data timeouts are read and written on the client
        ''' directly, in milliseconds.
        ''' </summary>
        <CategoryAttribute("Timeouts"), _
        DescriptionAttribute("The number of milliseconds to wait for the data response from the server."), _
        DefaultValueAttribute(60000)> _
        Public Property DataReceiveTimeout() As Integer

            Get
                Return Me.m_ftpClient.DataReceiveTimeout
            End Get

            Set(ByVal value As Integer)
                Me.m_ftpClient.DataReceiveTimeout = value
            End Set
        End Property

        <CategoryAttribute("Timeouts"), _
        DescriptionAttribute("The number of milliseconds to wait for the data request to be sent to the server."), _
        DefaultValueAttribute(60000)> _
        Public Property DataSendTimeout() As Integer

            Get
                Return Me.m_ftpClient.DataSendTimeout
            End Get

            Set(ByVal value As Integer)
                Me.m_ftpClient.DataSendTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Exposes the wrapped client itself. Settings changed through it bypass this component's
        ''' fields, and a later Connect or EndConnect overwrites RemoteFile.TransferMode with the
        ''' stored value.
        ''' </summary>
        <BrowsableAttribute(False)> _
        Public ReadOnly Property FtpClient() As FtpClient

            Get
                Return Me.m_ftpClient
            End Get
        End Property
        ''' <summary>
        ''' Kept only in this component until a connect passes it to the client.
        ''' </summary>
        <CategoryAttribute("Command Connection"), _
        DescriptionAttribute("The password (normally your email address for an anonymous user).")> _
        Public Property Password() As String

            Get
                Return Me.m_password
            End Get

            Set(ByVal value As String)
                Me.m_password = value
            End Set
        End Property
        ''' <summary>
        ''' The default is 21 both in the field initializer and in the designer metadata, so the two
        ''' agree.
        ''' </summary>
        <DefaultValueAttribute(21), _
        CategoryAttribute("Command Connection"), _
        DescriptionAttribute("The FTP server port number (eg. 21).")> _
        Public Property Port() As Integer

            Get
                Return Me.m_port
            End Get

            Set(ByVal value As Integer)
                Me.m_port = value
            End Set
        End Property
        <CategoryAttribute("Command Connection"), _
        DescriptionAttribute("The FTP server address (eg. 207.46.133.140 or ftp.microsoft.com).")> _
        Public Property ServerAddress() As String

            Get
                Return Me.m_serverAddress
            End Get

            Set(ByVal value As String)
                Me.m_serverAddress = value
            End Set
        End Property
        ''' <summary>
        ''' Forwarded to the client; this component keeps no copy, and the Nothing default lets the
        ''' designer treat an unset value as the default.
        ''' </summary>
        <DefaultValueAttribute(CType(Nothing, String)), _
        DescriptionAttribute("The object used to marshal the event handler calls as a result of FTP events.")> _
        Public Property SynchronizingObject() As System.ComponentModel.ISynchronizeInvoke

            Get
                Return Me.m_ftpClient.SynchronizingObject
            End Get

            Set(ByVal value As System.ComponentModel.ISynchronizeInvoke)
                Me.m_ftpClient.SynchronizingObject = value
            End Set
        End Property
        ''' <summary>
        ''' Held here, not on the client, so setting it while connected does not change
        ''' RemoteFile.TransferMode until the next Connect or EndConnect.
        ''' </summary>
        <CategoryAttribute("Data Connection"), _
        DefaultValueAttribute(TransferMode.Ascii), _
        DescriptionAttribute("The data transfer mode - ASCII or binary.")> _
        Public Property TransferMode() As TransferMode

            Get
                Return Me.m_transferMode
            End Get

            Set(ByVal value As TransferMode)
                Me.m_transferMode = value
            End Set
        End Property

        <CategoryAttribute("Command Connection"), _
         DescriptionAttribute("The user name (eg. Anonymous).")> _
         Public Property UserName() As String

            Get
                Return Me.m_userName
            End Get

            Set(ByVal value As String)
                Me.m_userName = value
            End Set
        End Property

#Region "Abort Event Members"

        ''' <summary>
        ''' These events are raised only by the On handlers, which forward the client's and
        ''' RemoteFile's events of the same name.
        ''' </summary>
        <DescriptionAttribute("The abort operation has completed.")> _
        Public Event AbortCompleted As FtpOperationCompletedEventHandler

#End Region

        <DescriptionAttribute("The command trace entry has been written.")> _
        Public Event CommandTraced As CommandTracedEventHandler

#Region "Connect Event Members"

        <DescriptionAttribute("The connection operation has completed.")> _
        Public Event ConnectCompleted As FtpOperationCompletedEventHandler


#End Region

#Region "DataTransferred Event Members"

        <DescriptionAttribute("Data has been transferred.")> _
        Public Event DataTransferred As DataTransferredEventHandler


#End Region

#Region "Download Event Members"

        <DescriptionAttribute("The download operation has completed.")> _
        Public Event DownloadCompleted As FtpOperationCompletedEventHandler


#End Region

#Region "Upload Event Members"

        <DescriptionAttribute("The upload operation has completed.")> _
        Public Event UploadCompleted As FtpOperationCompletedEventHandler

#End Region

#Region "Member Variables"

        ''' <summary>
        ''' Created with the component and never reassigned, so the handlers attached in the
        ''' constructor stay tied to this one client for the component's lifetime.
        ''' </summary>
        Private m_ftpClient As New FtpClient()
        Private m_password As String
        Private m_port As Integer = 21
        Private m_serverAddress As String
        ''' <summary>
        ''' Starts as Ascii, matching the designer default, and is copied to RemoteFile on each
        ''' connect.
        ''' </summary>
        Private m_transferMode As TransferMode = TransferMode.Ascii
        Private m_userName As String

#End Region
    End Class

End Namespace

Namespace Web.UI.Ftp.Commands

    ''' <summary>
    ''' Builds an FTP STOR command for a path. As in MakeDirectoryCommand, the string constructor
    ''' takes the path from the command text through ParseParameters, and ToString appends a space,
    ''' the path and lineTerminator.
    ''' </summary>
    Public Class StoreCommand
        Inherits FtpCommand

        Public Sub New()
            MyBase.New("STOR")
        End Sub

        Public Sub New(ByVal command As String)
            MyBase.New("STOR")
            Me.m_pathName = FtpCommand.ParseParameters(command)
        End Sub

        Public Overrides Function ToString() As String

            Return MyBase.ToString + " " + Me.m_pathName + lineTerminator
        End Function


        Public Property PathName() As String

            Get
                Return Me.m_pathName
            End Get

            Set(ByVal value As String)
                Me.m_pathName = value
            End Set
        End Property

        Private m_pathName As String
    End Class
End Namespace

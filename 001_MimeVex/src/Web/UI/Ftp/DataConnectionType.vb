Namespace Web.UI.Ftp
    ''' <remarks>
    ''' Specifies how data connection is established when you transfer items 
    ''' (files and folders) over an FTP client-server connection. 
    ''' </remarks>
    Public Enum DataConnectionType
        ''' <remarks>
        ''' The client opens the network listener for data connection 
        ''' and FTP server connects to it.
        ''' </remarks>
        Inbound

        ''' <remarks>
        ''' FTP server opens the network listener for data connection 
        ''' and the client connects to it.
        ''' </remarks>
        Outbound

        ''' <remarks>
        ''' If the FTP server can open the data connection then an outbound data 
        ''' connection is used; otherwise an inbound data connection is used.
        ''' </remarks>
        Auto
    End Enum
End Namespace

Namespace Web.UI.Ftp
    ''' <remarks>
    ''' Specifies type of context specific FTP trace entry.
    ''' </remarks>
    Public Enum CommandTraceEntryType
        ''' <remarks>
        ''' Command connection has been established with the FTP server.
        ''' </remarks>
        CommandConnection

        ''' <remarks>
        ''' Data connection has been made with the FTP server.
        ''' </remarks>
        DataConnection

        ''' <remarks>
        ''' FTP command has been issued to the FTP server.
        ''' </remarks>
        Command

        ''' <remarks>
        ''' FTP server has replied.
        ''' </remarks>
        CommandReply
    End Enum
End Namespace

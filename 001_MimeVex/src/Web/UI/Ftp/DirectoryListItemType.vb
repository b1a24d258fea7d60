Namespace Web.UI.Ftp
    ''' <remarks>
    ''' Specifies the type of a directory list item.
    ''' </remarks>
    Public Enum DirectoryListItemType
        ''' <remarks>
        ''' Directory list item specifies a file. 
        ''' </remarks>
        File

        ''' <remarks>
        ''' Directory list item specifies a folder.
        ''' </remarks>
        Directory

        ''' <remarks>
        ''' Directory list item specifies a symbolic link.
        ''' </remarks>
        SoftLink
    End Enum
End Namespace

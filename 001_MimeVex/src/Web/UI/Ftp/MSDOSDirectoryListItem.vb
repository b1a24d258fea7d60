' Builds a directory list entry from MS-DOS style listing fields. A directory flag is mapped to
' the Directory or File kind, and the link target is always left as Nothing.
Namespace Web.UI.Ftp
    Public Class MSDOSDirectoryListItem
        Inherits DirectoryListItem

        Public Sub New(ByVal [date] As String, ByVal time As String, ByVal isDirectory As Boolean, ByVal size As Long, ByVal name As String)
            MyBase.New(name, GetItemType(isDirectory), [date], time, size, Nothing)
        End Sub

        ''' <summary>
        ''' Shared, because instance members cannot be used inside the MyBase.New argument list.
        ''' </summary>
        Private Shared Function GetItemType(ByVal isDirectory As Boolean) As DirectoryListItemType
            If isDirectory Then
                Return DirectoryListItemType.Directory
            Else
                Return DirectoryListItemType.File
            End If
        End Function

    End Class
End Namespace

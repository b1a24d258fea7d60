Imports System.Configuration

Namespace Common.Configuration

    ''' <summary>
    ''' Values follow declaration order: File 0, Memory 1, SqlClient 2, Custom 3. Inserting a member
    ''' renumbers every member after it.
    ''' </summary>
    Public Enum UploadLocationProviderType
        ''' <summary>
        ''' Uploaded file is stored on disk.
        ''' </summary>
        File
        Memory
        SqlClient

        ''' <summary>
        ''' Custom provider is specified by app dev
        ''' </summary>
        Custom
    End Enum
End Namespace

Namespace Web.UI.Ftp
	''' <summary>
	''' Upload checks receive only a file name, while downloads receive a full DirectoryListItem, so
	''' upload filters cannot see listing details.
	''' </summary>
	Public Interface IFileFilter
		''' <remarks>
		''' This method determines if the file should be downloaded from the FTP 
		''' server during multiple file upload and download operations.
		''' </remarks>
		''' <param name="directoryListItem"><see cref="DirectoryListItem"/> object</param>
		''' <returns>true, if the file should be downloaded; false, otherwise</returns>
		Function IsFileToBeDownloaded(ByVal directoryListItem As DirectoryListItem) As Boolean

		''' <remarks>
		''' This method determines if the file should be uploaded to the FTP server 
		''' during multiple file upload and download operations.
		''' </remarks>
		''' <param name="fileName">File name</param>
		''' <returns>true, if the file should be uploaded; false, otherwise</returns>
		Function IsFileToBeUploaded(ByVal fileName As String) As Boolean
	End Interface
End Namespace

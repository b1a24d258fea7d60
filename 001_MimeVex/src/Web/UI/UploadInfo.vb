' Tracks an upload in progress and the files it produces. UploadInfo holds totals, limits,
' progress and error state, plus a list of UploadedFileInfo entries; disposing it deletes each
' entry's temporary file. Each UploadedFileInfo points at a temp file that can be opened for
' reading, deleted, or copied to a destination and then removed.
Imports System.IO

Namespace Web.UI

Public Class UploadedFileInfo
	Public FileName As String
	Public TempFileName As String
	Public ContentType As String
	Public Extension As String
	Public Size As Long
	
	' These fields are used internally for processing
	Friend StartOffset As Long
	Friend EndOffset As Long
	Friend LastWriteOffset As Long
	Friend FileStream As System.IO.FileStream
	
	' Methods
	Public Sub Delete()
		File.Delete(TempFileName)
	End Sub
	
	Public Function GetStream() As System.IO.FileStream
		Return File.Open(TempFileName, System.IO.FileMode.Open, FileAccess.Read)
	End Function
	
	Public Sub SaveAs(ByVal sPath As String)
		SaveAs(sPath, False)
	End Sub
	
	''' <summary>
	''' The copy runs before the delete, so if the copy throws (for example, the target exists and
	''' overwrite is False), the temp file stays in place.
	''' </summary>
	Public Sub SaveAs(ByVal sPath As String, ByVal bOverWrite As Boolean)
		File.Copy(TempFileName, sPath, bOverWrite)
		File.Delete(TempFileName)
	End Sub
	
End Class

Friend Class UploadInfo
	Implements IDisposable
	
	Public TempFolder As String
	Public TotalBytes As Long
	Public ReceivedBytes As Long
	Public Progress As Double
	Public CurrentFile As String
	Public MaximumBytes As Long
	Public MaximumFiles As Integer
	Public Aborted As Boolean
	Public [Error] As String
	Public Handled As Boolean
	Public Debug As Boolean
	
	' These fields are used internally for processing
	Friend Boundary As String
	Friend StartTime As DateTime
	
	Public Sub Dispose() Implements IDisposable.Dispose
		' Remove the uploaded files.
		For Each uploadedFile As UploadedFileInfo In UploadedFiles
			uploadedFile.Delete()
		Next
	End Sub
	
	Public UploadedFiles As New ArrayList
	
End Class

End Namespace

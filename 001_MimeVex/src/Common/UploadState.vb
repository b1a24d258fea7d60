Namespace Common
	''' <summary>
	''' Enumerates the possible states in the lifetime of an <see cref="UploadedFile"/>
	''' </summary>
	Public Enum UploadState

        ''' <summary>
		''' Represents the state when uploaded data is transferred from client to server (when <see cref="UploadedFile.InputStream"/> is available).
        ''' </summary>
		''' Receiving the uploaded file
        ReceivingData

        ''' <summary>
		''' Represents completed state of <see cref="UploadedFile"/>. At this state <see cref="UploadedFile.InputStream"/> 
		''' transfers the content of the uploaded file to an external storage.
        ''' </summary>
		''' Successfully completed the upload
        Complete

        ''' <summary>
		''' Represents error state of <see cref="UploadedFile"/>. This state occurs if <see cref="UploadedFile.ContentLength"/> 
		''' exceeds the value of <see cref="MimeVex.Web.UI.control.FileUpload.MaxFileSize"/> or an exception is thrown at any point.
        ''' </summary>
		''' There was an error reading the uploaded file
        [Error]

		''' <summary>
		''' Represents errored state of <see cref="UploadedFile"/>. State occurs if total file size is larger than maxRequestLength allows
		''' </summary>
		''' Max request length exceeded.
		ErrorMaxRequestLengthExceeded

    End Enum
End Namespace

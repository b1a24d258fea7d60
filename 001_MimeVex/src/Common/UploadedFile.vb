Imports System.IO

Namespace Common
    ''' <summary>
    ''' One file of a multipart/form-data POST as the upload module hands it to the configured
    ''' provider and then to the page (<see cref="UploadModule.UploadedFiles"/>).
    ''' </summary>
    Public Class UploadedFile

        Private _clientName As String
        Private _fieldName As String
        Private _state As UploadState = UploadState.ReceivingData
        Private _location As IUploadLocation
        Private _exception As Exception

        Public Sub New(ByVal fieldName As String, ByVal clientName As String)
            _fieldName = fieldName
            _clientName = clientName
        End Sub

        ''' <summary>The file name the browser sent.</summary>
        Public ReadOnly Property ClientName() As String
            Get
                Return _clientName
            End Get
        End Property

        ''' <summary>The name of the form field that carried the file.</summary>
        Public ReadOnly Property FieldName() As String
            Get
                Return _fieldName
            End Get
        End Property

        Public Property State() As UploadState
            Get
                Return _state
            End Get
            Set(ByVal value As UploadState)
                _state = value
            End Set
        End Property

        ''' <summary>The location the provider gave for this file.</summary>
        Public Property Location() As IUploadLocation
            Get
                Return _location
            End Get
            Set(ByVal value As IUploadLocation)
                _location = value
            End Set
        End Property

        ''' <summary>What went wrong when <see cref="State"/> is Error.</summary>
        Public Property Exception() As Exception
            Get
                Return _exception
            End Get
            Set(ByVal value As Exception)
                _exception = value
            End Set
        End Property

        ''' <summary>The stored content, read back from the location once the upload is complete.</summary>
        Public ReadOnly Property InputStream() As Stream
            Get
                If _state <> UploadState.Complete Then
                    Return Nothing
                End If
                Return _location.GetInputStream()
            End Get
        End Property
    End Class
End Namespace

Imports System

Namespace Common.ExcelLite
    '/// <summary>
    '/// Arguments for <see cref="e:MimeVex.Common.ExcelLite.ExcelDocument.IoWarning" /> event.
    '/// </summary>
    Public Class IoWarningEventArgs
        Inherits EventArgs
        ' Fields
        Private _fileName As String
        ''' <summary>
        ''' Set only by the Friend constructor and exposed read-only, so handlers cannot change what
        ''' is reported.
        ''' </summary>
        Private _operation As IoOperation
        Private _warningMsg As String

        ' Methods
        Friend Sub New(ByVal fileName As String, ByVal operation As IoOperation, ByVal warningMsg As String)
            ' No null checks are made. FileName and WarningMsg return exactly what was passed,
            ' Nothing included.
            Me._fileName = fileName
            Me._operation = operation
            Me._warningMsg = warningMsg
        End Sub


        ' Properties
        '/// <summary>
        '/// Gets the name of file.
        '/// </summary>
        Public ReadOnly Property FileName() As String
            Get
                Return Me._fileName
            End Get
        End Property

        '/// <summary>
        '/// Gets the kind of operation (read or write).
        '/// </summary>
        Public ReadOnly Property Operation() As IoOperation
            Get
                Return Me._operation
            End Get
        End Property

        '/// <summary>
        '/// Gets the warning message.
        '/// </summary>
        Public ReadOnly Property WarningMsg() As String
            Get
                Return Me._warningMsg
            End Get
        End Property

    End Class


End Namespace

Namespace Web.UI.Ftp.Commands

    ''' <summary>
    ''' Gets the structure mount command.
    ''' </summary>
    Public Class StructureMountCommand
        Inherits FtpCommand

#Region "Private Members"

        Private pathNameValue As String

#End Region

#Region "Public Constructors"

        ''' <summary>
        ''' Instantiates a StructureMountCommand object.
        ''' </summary>
        Public Sub New()
            ' PathName starts as Nothing and should be set before the command is sent.
            MyBase.New("SMNT")
        End Sub

        ''' <summary>
        ''' Instantiates a StructureMountCommand object.
        ''' </summary>
        ''' <param name="command">Command parameter</param>
        Public Sub New(ByVal command As String)
            ' Takes a whole received command line. The path is taken from its parameters by
            ' ParseParameters.
            MyBase.New("SMNT")
            Me.pathNameValue = FtpCommand.ParseParameters(command)
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Converts this SMNT object to a string.
        ''' </summary>
        ''' <returns>The FTP command string</returns>
        Public Overrides Function ToString() As String
            ' Produces "SMNT <path>" followed by the line terminator. A Nothing path leaves "SMNT
            ' " with a trailing space.
            Return MyBase.ToString() & " " & pathNameValue & MyBase.lineTerminator
        End Function

#End Region

#Region "Public Properties"

        Public Property PathName() As String
            Get
                Return pathNameValue
            End Get
            Set(value As String)
                pathNameValue = value
            End Set
        End Property

#End Region

    End Class

End Namespace

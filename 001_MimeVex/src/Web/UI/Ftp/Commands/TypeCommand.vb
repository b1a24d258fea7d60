Imports System.Text
Imports System.Text.RegularExpressions

Namespace Web.UI.Ftp.Commands
''' <summary>
''' Represents an FTP TYPE command.
''' </summary>
Public Class TypeCommand
    Inherits FtpCommand

    Public Const asciiTypeCode As Char = "A"c
    Public Const carriageControltFormatCode As Char = "C"c
    Public Const ebcdicTypeCode As Char = "E"c
    Public Const imageTypeCode As Char = "I"c
    Public Const localByteTypeCode As Char = "L"c
    Public Const nonprintFormatCode As Char = "N"c
    Public Const telnetFormatCode As Char = "T"c

    Private m_byteSize As Long
    ''' <summary>
    ''' With these defaults ToString gives "TYPE A". Nonprint is the default format, so it is
    ''' omitted.
    ''' </summary>
    Private m_formatCode As Char = nonprintFormatCode
    Private m_typeCode As Char = asciiTypeCode

    ''' <summary>
    ''' Initializes a new instance of the TypeCommand class.
    ''' </summary>
    Public Sub New()
        MyBase.New("TYPE")
    End Sub ' New

    ''' <summary>
    ''' Initializes a new instance of the 
    ''' TypeCommand class with the specified
    ''' command string.
    ''' </summary>
    ''' <param name="command">The command.</param>
    Public Sub New(ByVal command As String)
        MyBase.New("TYPE")
        Dim parameters As String = ParseParameters(command)
        ' This fails with IndexOutOfRangeException if the parsed parameter text is empty.
        m_typeCode = parameters(0)
        If m_typeCode = asciiTypeCode OrElse m_typeCode = ebcdicTypeCode Then
            Dim expression As Regex = New Regex("(?<=\S+ ).+")
            Dim match As Match = expression.Match(parameters)
            If match.Success Then
                m_formatCode = match.Value(0)
            End If
        End If
        If m_typeCode = localByteTypeCode Then
            Dim expression As Regex = New Regex("(?<=\S+ ).+")
            Dim match As Match = expression.Match(parameters)
            ' The local byte type requires a byte size. Without one the command is rejected rather
            ' than keeping ByteSize 0.
            If Not match.Success Then
				Dim message As String = "The type command syntax is invalid - " & command
				Ftp.Trace(message)
                Throw New FtpException(message)
            End If
            Try
                ' A non-numeric size is wrapped in FtpException, with the parse error as the inner
                ' exception.
                m_byteSize = Long.Parse(match.Value)
            Catch ex As Exception
				Dim message As String = "The type command syntax is invalid - " & command & " - " & ex.ToString()
				Ftp.Trace(message)
                Throw New FtpException(message, ex)
            End Try
        End If
    End Sub ' New

    ''' <summary>
    ''' Returns the string representation of the FTP command.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As StringBuilder = New StringBuilder()
        sb.Append(MyBase.ToString())
        sb.Append(" ")
        sb.Append(m_typeCode)
        If m_typeCode = asciiTypeCode OrElse m_typeCode = ebcdicTypeCode Then
            If m_formatCode <> nonprintFormatCode Then
                sb.Append(" ")
                sb.Append(m_formatCode)
            End If
        End If
        If m_typeCode = localByteTypeCode Then
            sb.Append(" ")
            ' The size is written in decimal, so ByteSize 8 gives "TYPE L 8".
            sb.Append(m_byteSize)
        End If
        sb.Append(lineTerminator)
		Return sb.ToString()
    End Function

    ''' <summary>
    ''' Gets or sets the size as a power of two.
    ''' </summary>
    Public Property ByteSize() As Long
		Get
			Return m_byteSize
		End Get
		Set(ByVal value As Long)
			m_byteSize = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the control character behavior.
	''' </summary>
	''' <remarks>The CarriageControlTelnetFormat and NonPrintFormat are only used if the 
	''' type code is A or E.</remarks>
	Public Property FormatCode() As Char
		Get
			Return m_formatCode
		End Get
		Set(ByVal value As Char)
			m_formatCode = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the file type.
	''' </summary>
	Public Property TypeCode() As Char
		Get
			Return m_typeCode
		End Get
		Set(ByVal value As Char)
			m_typeCode = value
		End Set
	End Property

	
End Class

End Namespace

Imports System.Text

Namespace Web.UI.Ftp
    ''' <summary>
    ''' Trace output and the once-per-process notice of the FTP classes. Tracing is on when the
    ''' "MimeVex.Web.UI.Ftp" switch is set in the application configuration.
    ''' </summary>
    Friend Module Ftp

        Private Const productName As String = "MimeVex.Web.UI.Ftp FTP Class Library"
        ''' <summary>
        ''' A module field, so a single flag is shared by every caller in the process.
        ''' </summary>
        Private nagged As Boolean

        ''' <summary>
        ''' The switch is looked up by name in the application configuration. TraceEnabled and every
        ''' Trace method check it, so with tracing off they return before building any text.
        ''' </summary>
        Private traceSwitch As New BooleanSwitch( _
            "MimeVex.Web.UI.Ftp", "FTP Class Library")

        Public ReadOnly Property TraceEnabled() As Boolean
            Get
                Return traceSwitch.Enabled
            End Get
        End Property

        Public Sub ShowNagDialog()

            ' nagged is module-wide, so this runs at most once per process.
            If nagged = True Then Exit Sub

            Dim dialogText As New StringBuilder

            ' Set after the check, so any later call leaves at the first test.
            nagged = True

        End Sub

        Public Sub Trace(ByVal text As String)

            If traceSwitch.Enabled Then ' Only trace if the trace switch is on.

                ' The flush after each line pushes the text to the listeners at once, rather than
                ' leaving it buffered.
                Diagnostics.Trace.WriteLine(text)
                Diagnostics.Trace.Flush()

            End If

        End Sub

        Public Sub Trace(ByVal ex As Exception)
            ' The check avoids building the exception text, which includes the stack trace, when
            ' tracing is off.
            If traceSwitch.Enabled Then Trace(ex.ToString())
        End Sub

        ''' <summary>
        ''' TraceEntry("FtpClient", "Get", "a.txt", Nothing) writes "Entering FtpClient.Get(a.txt,
        ''' Nothing)". A call with no arguments ends in "()".
        ''' </summary>
        Public Sub TraceEntry(ByVal className As String, ByVal methodName As String, ByVal ParamArray args() As Object)
            If Not traceSwitch.Enabled Then Exit Sub

            Dim text As New StringBuilder
            text.Append("Entering ").Append(className).Append(".").Append(methodName).Append("(")
            If args IsNot Nothing Then
                For index As Integer = 0 To args.Length - 1
                    If index > 0 Then text.Append(", ")
                    If args(index) Is Nothing Then
                        text.Append("Nothing")
                    Else
                        text.Append(args(index).ToString())
                    End If
                Next
            End If
            text.Append(")")
            Trace(text.ToString())
        End Sub

        Public Sub TraceExit(ByVal className As String, ByVal methodName As String)
            If traceSwitch.Enabled Then Trace("Exiting " & className & "." & methodName)
        End Sub

        ''' <summary>
        ''' A result of 42 writes "Exiting X.Y returning 42"; a null result is shown as "Nothing".
        ''' </summary>
        Public Sub TraceExit(ByVal className As String, ByVal methodName As String, ByVal result As Object)
            If Not traceSwitch.Enabled Then Exit Sub

            Dim resultText As String = "Nothing"
            If result IsNot Nothing Then resultText = result.ToString()
            Trace("Exiting " & className & "." & methodName & " returning " & resultText)
        End Sub

    End Module
End Namespace

Namespace Common.EmailChecker
Friend Class EmailChecker

    Private Const productName As String = "MimeVex.Common Email Checker Class Library"
    Private Shared nagged As Boolean

    Friend Shared traceSwitch As New BooleanSwitch( _
     "MimeVex.Common.EmailChecker", "Email Checker Class Library")


    Public Shared Sub ShowNagDialog()

        ' nagged is shared, so this runs at most once per process and later calls return here.
        If nagged = True Then Exit Sub

        Dim dialogText As New System.Text.StringBuilder

        nagged = True

    End Sub

    Public Shared Sub Trace(ByVal text As String)

        If traceSwitch.Enabled Then ' Only trace if the trace switch is on.

            Diagnostics.Trace.WriteLine(text)

            ' Flush the trace output immediatly (this is not very efficient,
            ' use with caution).
            Diagnostics.Trace.Flush()

        End If

    End Sub

End Class
End Namespace

' Builds JavaScript source text through chained calls that append to one StringBuilder. In
' formatted mode each line is tab-indented by the current depth and ends with a newline. Otherwise
' lines are joined by single spaces, except that a part containing "//" forces a newline.
' OpenBlock and CloseBlock keep brace nesting and indentation in step, and ToString throws while
' any block is still open.
Imports System.Web
Imports System.Text

Namespace Web.UI.BusyBox.Utilities

    Friend Class JavaScriptBuilder
        Private sb As New StringBuilder
        Private currIndent As Integer
        ''' <summary>
        ''' Counts unclosed blocks separately from currIndent, because the Indent property can
        ''' overwrite currIndent.
        ''' </summary>
        Private openBlocks As Integer
        Private Format As Boolean
        Public Sub New()
        End Sub
        Public Sub New(ByVal formatted As Boolean)
            Format = formatted
        End Sub
        Public Function AddCommentLine(ByVal ParamArray commentText() As String) As JavaScriptBuilder
            If Format Then
                For i As Integer = 0 To currIndent - 1
                    sb.Append(ControlChars.Tab)
                Next

                sb.Append("// ")
                For Each s As String In commentText
                    sb.Append(s)
                Next
                sb.Append(Environment.NewLine)
            End If

            Return Me
        End Function
        Public Function AddLine(ByVal ParamArray parts() As String) As JavaScriptBuilder
            ' An empty first part drops the whole line, so callers can pass a blank string to skip
            ' output; a Nothing first part is still written.
            If parts(0) IsNot Nothing AndAlso parts(0).Length = 0 Then
                Return Me
            End If

            Dim i As Integer
            If Format Then
                For i = 0 To currIndent - 1
                    sb.Append(ControlChars.Tab)
                Next
            End If

            Dim requiresLineBreak As Boolean = Format
            For Each s As String In parts
                sb.Append(s)
                ' A line comment swallows whatever follows on the same line, so any part
                ' containing "//" ends the line even in unformatted mode.
                If s IsNot Nothing AndAlso s.IndexOf("//") <> -1 Then
                    requiresLineBreak = True
                End If
            Next

            If requiresLineBreak Then
                sb.Append(Environment.NewLine)
            ElseIf parts.Length > 0 Then
                sb.Append(" ")
            End If

            Return Me
        End Function
        Public Function CloseBlock() As JavaScriptBuilder
            If openBlocks < 1 Then
                Throw New InvalidOperationException("JavaScriptBuilder.CloseBlock() called when no blocks open")
            End If

            ' Indent drops before the brace is written, so the brace lines up with the line that
            ' opened the block.
            currIndent -= 1
            openBlocks -= 1
            AddLine("}")

            Return Me
        End Function
        Public Function OpenBlock() As JavaScriptBuilder
            AddLine("{")
            currIndent += 1
            openBlocks += 1

            Return Me
        End Function
        Public Overrides Function ToString() As String
            If openBlocks > 0 Then
                Throw New InvalidOperationException("JavaScriptBuilder: code blocks are still open")
            End If

            Return sb.ToString()
        End Function
        Public Property Indent() As Integer
            Get
                Return currIndent
            End Get
            Set(ByVal value As Integer)
                currIndent = value
            End Set
        End Property

    End Class

End Namespace

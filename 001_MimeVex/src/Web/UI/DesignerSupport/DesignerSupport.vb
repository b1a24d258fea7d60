' Turns a URL from a control's markup into a file system path at design time. It asks the running
' Visual Studio instance (its DTE automation object) for the full path of the active document or
' its project. ResolveURL picks that base from the URL's form and passes it to one of two
' combiners, which split paths into segments through CleanArray and rejoin them with backslashes.
Imports System.IO
Imports System.Web.UI
Imports System.Text

Namespace Web.UI.DesignerSupport
Public Class DesignerSupport
    ''' <summary>
    ''' Keeps the entries that are not blank after trimming, in order, growing the result one slot
    ''' per kept entry; {"a", " ", "b"} gives {"a", "b"}. When nothing survives, the result is
    ''' Nothing rather than an empty array.
    ''' </summary>
    Public Shared Function CleanArray(ByVal arr() As String) As String()
        Dim dest() As String = Nothing
        Dim i As Integer = 0
        For j As Integer = 0 To arr.Length - 1
            If arr(j).Trim <> "" Then
                ReDim Preserve dest(i - 1 + 1)
                dest(i) = arr(j)
                i += 1
            End If
        Next
        Return dest
    End Function

    ''' <summary>
    ''' Each '..' in the target drops one trailing folder of the document's directory and skips one
    ''' leading target segment. For C:\site\pages\a.aspx and ../img/x.gif, doc is {C:, site, pages},
    ''' k = 2 and p = 1, giving C:\site\img\x.gif.
    ''' </summary>
    Private Shared Function CombineDocumentRelative(ByVal DocumentPath As String, ByVal TargetPath As String) As String
        Dim target() As String = Nothing
        Dim doc() As String = Nothing

        Dim splitString() As Char = New Char() {"\"c}
        Dim splitChar() As Char = splitString
        doc = CleanArray(Path.GetDirectoryName(DocumentPath).Split(splitChar))

        splitString = New Char() {"/"c}
        splitChar = splitString
        target = CleanArray(TargetPath.Split(splitChar))

        Dim k As Integer = doc.Length
        Dim p As Integer = 0
        For l As Integer = 0 To target.Length - 1
            If target(l) = ".." Then
                k -= 1
                p += 1
            End If
        Next

        Dim sb As New StringBuilder()
        For n As Integer = 0 To k - 1
            sb.Append(doc(n))
            sb.Append("\")
        Next

        For o As Integer = p To target.Length - 1
            sb.Append(target(o))

            If o <> target.Length - 1 Then
                sb.Append("\")
            End If
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Appends every target segment under the folder of the given path, with no '..' handling. For
    ''' a project path C:\site\ and /img/x.gif, GetDirectoryName yields C:\site, so the result is
    ''' C:\site\img\x.gif.
    ''' </summary>
    Private Shared Function CombineRootRelative(ByVal DocumentPath As String, ByVal TargetPath As String) As String
        Dim target() As String = Nothing
        Dim doc() As String = Nothing
        Dim splitString() As Char = New Char() {"\"c}
        Dim splitChar() As Char = splitString
        doc = CleanArray(Path.GetDirectoryName(DocumentPath).Split(splitChar))

        splitString = New Char() {"/"c}
        splitChar = splitString
        target = CleanArray(TargetPath.Split(splitChar))

        Dim sb As New System.Text.StringBuilder()
        For m As Integer = 0 To doc.Length - 1
            sb.Append(doc(m))
            sb.Append("\")
        Next

        For o As Integer = 0 To target.Length - 1
            sb.Append(target(o))

            If o <> target.Length - 1 Then
                sb.Append("\")
            End If
        Next

        Return sb.ToString()
    End Function

    Public Shared Function ResolveURL(ByVal URL As String) As String
        Dim Result As String = ""

        Try

            ' Values of two characters or fewer, such as '..' or '/' alone, come back unchanged,
            ' which also keeps the Substring calls below in range.
            If (URL.Length <= 2) Then
                Result = URL
                Return Result
            End If

            If (URL.Substring(0, 2) = "..") Then
                Result = CombineDocumentRelative(CStr(System.Runtime.InteropServices.Marshal.GetActiveObject("VisualStudio.DTE").ActiveDocument.ProjectItem.Properties("FullPath").Value), URL)

            ElseIf (URL.Substring(0, 1) = "/") Then
                Result = CombineRootRelative(CStr(System.Runtime.InteropServices.Marshal.GetActiveObject("VisualStudio.DTE").ActiveDocument.ProjectItem.ContainingProject.Properties("FullPath").Value), URL)

            ElseIf File.Exists(URL) Then
                Result = URL

            Else
                Result = CombineRootRelative(CStr(System.Runtime.InteropServices.Marshal.GetActiveObject("VisualStudio.DTE").ActiveDocument.ProjectItem.ContainingProject.Properties("FullPath").Value), URL)

            End If

            Return Result
        Catch
            Return ""

        End Try
    End Function
End Class
End Namespace

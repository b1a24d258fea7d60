' Registers client-side JavaScript from assembly resources on an ASP.NET page, at most once per
' key. GetJavaScript reads an embedded .js file and wraps it in a script tag. The
' RegisterClientScript overloads then register that text under one shared key. RegisterScriptBlock
' either pulls a named string from the control type's resource set or emits a tag that points at
' an external file.
Imports System.Web.UI
Imports System.Resources
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Web.UI.Util
Friend Class ResourceHelper
    ''' <summary>
    ''' Every RegisterClientScript call uses this single key. Only the first script registered that
    ''' way on a page is kept, and later ones are skipped.
    ''' </summary>
    Public Shared ReadOnly RichDatePickerClientScriptKey As String = _
      "MimeVex.Web.UI..ClientScriptKey"

    Private Sub New() 'Prevents the class from being instantiated
    End Sub

#Region "Java Script Functions"

    Public Shared Function GetJavaScript(ByVal type As Type, ByVal javaScript As ResourceJavaScript) As String
        Try

            Dim scriptHTML As New StringBuilder
            scriptHTML.Append("<script language='javascript'><!--")
            scriptHTML.Append(Environment.NewLine)
            ' For example, a type in namespace A.B with enum member X gives the name
            ' A.B.RichSlider.JavaScript.X.js.
            Dim fullName As String = type.Namespace & ".RichSlider.JavaScript." & javaScript.ToString & ".js"

            Using sr As StreamReader = New StreamReader( _
            type.Assembly.GetManifestResourceStream(fullName))
                scriptHTML.Append(sr.ReadToEnd())
            End Using
            scriptHTML.Append(Environment.NewLine)
            scriptHTML.Append("//--></script>")
            Return scriptHTML.ToString

        Catch ex As Exception
            ' A missing resource or a read failure ends up here. The original error is kept as the
            ' inner exception.
            Throw New ApplicationException("Unable to get javascript", ex)
        End Try
    End Function

    Public Shared Sub RegisterClientScript(ByVal page As Page, ByVal script As String)
        Dim key As String = RichDatePickerClientScriptKey
        If Not page.IsClientScriptBlockRegistered(key) Then
            page.RegisterClientScriptBlock(key, script)
        End If
    End Sub

    Public Shared Sub RegisterClientScript(ByVal type As Type, ByVal page As Page, ByVal script As ResourceJavaScript)
        RegisterClientScript(page, GetJavaScript(type, script))
    End Sub

#End Region

    Public Shared Sub RegisterScriptBlock(ByVal ctrlType As Type, ByVal page As Page, _
                                          ByVal controlName As String, ByVal scriptName As String)
        If page Is Nothing Then
            Exit Sub
        End If
        If page.IsClientScriptBlockRegistered(controlName) Then
            Exit Sub
        End If

        Dim rm As New ResourceManager(ctrlType)
        ' With createIfNotExists and tryParents both True, the lookup falls back through parent
        ' cultures when the current culture has no resource set.
        Dim sScript As String = rm.GetResourceSet(CultureInfo.CurrentCulture, True, True).GetString(scriptName)
        page.RegisterClientScriptBlock(controlName, sScript)
    End Sub

    Public Shared Sub RegisterScriptBlock(ByVal ctrlType As Type, ByVal page As Page, _
                                          ByVal controlName As String, ByVal scriptName As String, _
                                          ByVal useExternal As Boolean, ByVal externalPath As String)

        If page Is Nothing Then
            Exit Sub
        End If
        If page.IsClientScriptBlockRegistered(controlName) Then
            Exit Sub
        End If

        ' The resource string is used unless an external path is requested and is non-empty.
        ' Because OrElse short-circuits, externalPath is read only when useExternal is True, and
        ' it must then not be Nothing.
        If Not useExternal OrElse externalPath.Length = 0 Then

            Dim rm As New ResourceManager(ctrlType)
            Dim sScript As String = rm.GetResourceSet(CultureInfo.CurrentCulture, True, True).GetString(scriptName)
            page.RegisterClientScriptBlock(controlName, sScript)
        Else
            page.RegisterClientScriptBlock(controlName, "<script language=" + ControlChars.Quote + "javascript" + ControlChars.Quote + " src=" + ControlChars.Quote + externalPath + ControlChars.Quote + "></script>" + ControlChars.Lf)

        End If
    End Sub

    Public Shared Sub RegisterStartUpScript(ByVal page As Page, ByVal script As String, ByVal key As String)
        ' Keyed separately from client script blocks. A startup script already registered under
        ' the same key is left in place.
        If Not page.IsStartupScriptRegistered(key) Then
            page.RegisterStartupScript(key, script)
        End If
    End Sub

End Class
End Namespace

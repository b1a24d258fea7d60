' Registers a client script block on a page at most once per control name, taking the script text
' from the culture-specific resources of a given type. The second overload can instead emit a
' script tag that points to an external file. Both overloads do nothing when the page is Nothing.
Imports System
Imports System.Web.UI
Imports System.Resources
Imports System.Globalization

Namespace Web.UI.MUtil

Friend Class ResourceHelper

    Public Shared Sub RegisterScriptBlock(ByVal ctrlType As Type, ByVal page As Page, ByVal controlName As String, ByVal scriptName As String)
        If Not page Is Nothing Then
            If Not page.IsClientScriptBlockRegistered(controlName) Then
                Dim rm As ResourceManager = New ResourceManager(ctrlType)
                Dim strScript As String
                ' With createIfNotExists and tryParents both True, the resource set falls back
                ' through parent cultures before scriptName is looked up in it.
                strScript = rm.GetResourceSet(CultureInfo.CurrentCulture, True, True).GetString(scriptName)
                page.RegisterClientScriptBlock(controlName, strScript)
            End If
        End If
    End Sub

    Public Shared Sub RegisterScriptBlock(ByVal ctrlType As Type, ByVal page As Page, ByVal controlName As String, ByVal scriptName As String, ByVal useExternal As Boolean, ByVal externalPath As String)

        If Not page Is Nothing Then
            If Not page.IsClientScriptBlockRegistered(controlName) Then

                ' An empty externalPath falls back to the embedded script even when useExternal is
                ' True.
                If (Not useExternal) OrElse externalPath.Length = 0 Then
                    Dim rm As ResourceManager = New ResourceManager(ctrlType)
                    Dim strScript As String
                    strScript = rm.GetResourceSet(CultureInfo.CurrentCulture, True, True).GetString(scriptName)
                    page.RegisterClientScriptBlock(controlName, strScript)
                Else
                    page.RegisterClientScriptBlock(controlName, "<script language=""javascript"" src=""" & externalPath & """></script>" & Chr(10))
                End If

            End If
        End If
    End Sub

End Class
End Namespace

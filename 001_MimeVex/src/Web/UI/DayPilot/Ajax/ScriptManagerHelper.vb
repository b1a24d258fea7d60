Imports System.Web.UI

Namespace Web.UI.DayPilot.Ajax
    ''' <summary>
    ''' Registers a startup script through the page's ScriptManager when there is one (so it also
    ''' runs after a partial update), else through ClientScript.
    ''' </summary>
    Friend Class ScriptManagerHelper
        Shared Sub RegisterStartupScript(ByVal control As Control, ByVal type As Type, ByVal key As String, ByVal script As String, ByVal addScriptTags As Boolean)
            If ScriptManager.GetCurrent(control.Page) IsNot Nothing Then
                ScriptManager.RegisterStartupScript(control, type, key, script, addScriptTags)
            Else
                control.Page.ClientScript.RegisterStartupScript(type, key, script, addScriptTags)
            End If
        End Sub
    End Class
End Namespace

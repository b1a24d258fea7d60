' Extends the DataGrid so that groups of cells can be shown or hidden in the browser and stay that
' way across postbacks. While items bind, cells get an id from their CSS class. A client script
' hides or shows every cell with a given id and records the toggled icon ids in a hidden field
' named after the grid's ClientID. On postback, LoadPostData reads that field back into
' ExpandedClientIDs, and OnPreRender writes it out again together with a startup script that
' replays the expansions.
Imports System
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing

Namespace Web.UI

    <ToolboxBitmap(GetType(MimeVex.Web.UI.ExDataGrid), "Ico.ExDataGrid.bmp")> _
    Public Class ExDataGrid
        Inherits System.Web.UI.WebControls.DataGrid
        Implements IPostBackDataHandler

        Private Const EXPANDEDCLIENTIDS_HIDDENFIELDNAME As String = "ExDataGrid_ExpandedIDs_"
        Friend Const EXPANDEDCLIENTIDS_SEPARATOR As String = ", "

        Friend Property ExpandedClientIDs() As String
            Get
                Return _expandedClientIDs
            End Get
            Set(ByVal value As String)
                _expandedClientIDs = value

                ' The browser removes a collapsed id by replacing it with nothing, which leaves
                ' doubled separators. This step and the trims below normalize the list, so ", a, ,
                ' b, " becomes "a, b". The value must not be Nothing.
                _expandedClientIDs = _expandedClientIDs.Replace(", , ", EXPANDEDCLIENTIDS_SEPARATOR)

                If _expandedClientIDs.StartsWith(EXPANDEDCLIENTIDS_SEPARATOR) = True Then
                    _expandedClientIDs = _expandedClientIDs.Remove(0, EXPANDEDCLIENTIDS_SEPARATOR.Length)
                End If

                If _expandedClientIDs.EndsWith(EXPANDEDCLIENTIDS_SEPARATOR) = True Then
                    _expandedClientIDs = _expandedClientIDs.Substring(0, _expandedClientIDs.Length - EXPANDEDCLIENTIDS_SEPARATOR.Length)
                End If
            End Set
        End Property

        Private _expandedClientIDs As String = String.Empty

        ''' <summary>
        ''' ToggleExpand flips display on each cell whose id equals idString and swaps the plus or
        ''' minus icon. ChangeRowState then appends the icon's id to the grid's hidden field, or
        ''' removes it from the field.
        ''' </summary>
        Private Const _scriptToggle As String = "<script language=""JavaScript""> " & _
"function ToggleExpand(idString, sender, dataGrid) { " & _
"var rows = document.getElementById(dataGrid).rows; " & _
"for (var i = 0; i < rows.length; i++) { " & _
"for (var j = 0; j < rows[i].cells.length; j++) { " & _
"var oElement = rows[i].cells[j]; " & _
"if(oElement.id == idString) { " & _
"if(oElement.style.display == ""none"") { " & _
"oElement.style.display = """"; " & _
"} " & _
"else { " & _
" oElement.style.display = ""none""; " & _
"} " & _
"} " & _
"} " & _
"} " & _
"if(sender.src.toLowerCase().indexOf(""plus.gif"") > -1) { " & _
"sender.src = ""./images/minus.gif""; " & _
"ChangeRowState(sender, 1, dataGrid); " & _
"}  " & _
"else { " & _
"sender.src = ""./images/plus.gif""; " & _
"ChangeRowState(sender, 0, dataGrid); " & _
"} " & _
"} " & _
"function ChangeRowState(sender, state, dataGrid) { " & _
"var rowStates = document.getElementsByName(""ExDataGrid_ExpandedIDs_"" + dataGrid)[0].value; " & _
"if(state == 1) { " & vbTab & _
"if(rowStates.indexOf(sender.id) == -1) " & vbTab & _
"rowStates += "", "" + sender.id; " & _
"} else if(state == 0) " & _
"rowStates = rowStates.replace(sender.id, """"); " & _
"document.getElementsByName(""ExDataGrid_ExpandedIDs_"" + dataGrid)[0].value = rowStates; " & _
"} " & _
"</script>"

        ''' <summary>
        ''' The two @ placeholders are filled in per grid in OnPreRender. The script splits the
        ''' hidden field on ", " and calls ToggleExpand again for each entry that contains Icon,
        ''' which restores expanded groups after a reload.
        ''' </summary>
        Private Const _scriptStartup As String = "<script language=""JavaScript""> var hiddenField = " & _
"document.getElementsByName(""@ExDataGrid_ExpandedIDs_DataGrid"")[0].value.split("", ""); " & _
"for(var index = 0; index < hiddenField.length; index++) { " & _
"if(hiddenField[index].indexOf(""Icon"") > -1) { " & _
"var group = /_ctl\d*_(.+)_ctl_Icon$/.exec(hiddenField[index])[1]; " & _
"ToggleExpand(group,document.getElementById(hiddenField[index]) , """ & _
"@DataGrid"")" & vbTab & "} } </script>"


        Protected Overrides Sub OnItemDataBound(ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
            If e.Item.ItemType = ListItemType.Item _
                OrElse e.Item.ItemType = ListItemType.AlternatingItem _
                OrElse e.Item.ItemType = ListItemType.SelectedItem _
                OrElse e.Item.ItemType = ListItemType.Header _
                OrElse e.Item.ItemType = ListItemType.Footer Then

                Dim dataItem As Object = e.Item.DataItem
                Dim cellIndex As Integer

                For cellIndex = 0 To e.Item.Cells.Count - 1
                    ' A cell whose CssClass has more than one character gets that class as its id,
                    ' so ToggleExpand treats all cells sharing the class as one group.
                    If e.Item.Cells(cellIndex).CssClass.Length > 1 Then
                        e.Item.Cells(cellIndex).Attributes.Add("id", e.Item.Cells(cellIndex).CssClass)
                    End If
                Next
            End If

            MyBase.OnItemDataBound(e)
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
            MyBase.OnPreRender(e)

            ' This call makes LoadPostData run on postback, because no posted field is keyed by
            ' this control's UniqueID.
            Page.RegisterRequiresPostBack(Me)

            Dim exDataGridExpandedKey As String = EXPANDEDCLIENTIDS_HIDDENFIELDNAME & Me.ClientID

            Me.Attributes.Add("ExpandedClientIDsName", exDataGridExpandedKey)
            ' For a grid with ClientID Grid1, the field is named ExDataGrid_ExpandedIDs_Grid1 and
            ' holds the normalized list, which the client script then extends.
            Page.RegisterHiddenField(exDataGridExpandedKey, Me.ExpandedClientIDs)

            ' The key depends on the type only, so the shared functions are emitted once even when
            ' a page holds several grids.
            Page.RegisterClientScriptBlock(Me.GetType().ToString & _
              "_scriptToggleExpand", _scriptToggle)

            Dim script As String = _scriptStartup.Replace("@ExDataGrid_ExpandedIDs_DataGrid", EXPANDEDCLIENTIDS_HIDDENFIELDNAME + Me.ClientID)
            script = script.Replace("@DataGrid", Me.ClientID)
            ' This key also includes UniqueID, so each grid registers its own replay script.
            Page.RegisterStartupScript(Me.GetType().ToString & Me.UniqueID & "_Startup", script)
        End Sub

        Public Sub RaisePostDataChangedEvent() Implements System.Web.UI.IPostBackDataHandler.RaisePostDataChangedEvent

        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements System.Web.UI.IPostBackDataHandler.LoadPostData
            Dim exDataGridExpandedKey As String = EXPANDEDCLIENTIDS_HIDDENFIELDNAME + Me.ClientID
            If postCollection(exDataGridExpandedKey) IsNot Nothing Then
                ExpandedClientIDs = postCollection(exDataGridExpandedKey)
            End If

            ' Returning False tells ASP.NET not to call RaisePostDataChangedEvent, so no change
            ' event follows.
            Return False
        End Function

        Public Sub New()
        End Sub

    End Class

End Namespace

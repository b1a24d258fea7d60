Imports System.Data
Imports System.Web.UI.WebControls
Imports MimeVex.Web.UI

' Code-behind of the test pages in ControlsSite (the pages name these classes in Inherits); each
' writes what the controls raised into its Log label.

Public Class NavigatorsPage
    Inherits System.Web.UI.Page
    Protected Grid1 As DataGrid
    Protected Nav1 As DataGridNavigator
    Protected View1 As GridView
    Protected Nav2 As GridViewNavigator
    Protected Timer1 As ClientTimer
    Protected Log As Label

    ''' <summary>
    ''' Handlers are attached on every request, postbacks included, because ASP.NET raises postback
    ''' events after Load. A handler added only on the first GET would never see them. Each handler
    ''' appends "prefix:CommandName=Argument;" to Log, which ControlsTests reads back, for example
    ''' "DG:PAGE=3;".
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        AddHandler Nav1.Command, Sub(s, a) Log.Text &= "DG:" & a.CommandName & "=" & CStr(a.CommandArgument) & ";"
        AddHandler Nav2.Command, Sub(s, a) Log.Text &= "GV:" & a.CommandName & "=" & CStr(a.CommandArgument) & ";"
        ' ControlsTests posts Timer1 with the argument 1500 and expects "Elapsed=1500;", so the
        ' posted argument arrives here as SignalTime.
        AddHandler Timer1.Elapsed, Sub(s, a) Log.Text &= "Elapsed=" & a.SignalTime & ";"
        Timer1.Interval = 1500
        Timer1.Enabled = True
        ' Seven integer rows, 1 to 7, are bound to both grids on every request, so each navigator
        ' has pages to link to.
        Dim t As New DataTable
        t.Columns.Add("N", GetType(Integer))
        For i As Integer = 1 To 7
            t.Rows.Add(i)
        Next
        Grid1.DataSource = t
        Grid1.DataBind()
        View1.DataSource = t
        View1.DataBind()
    End Sub
End Class

Public Class ExGridPage
    Inherits System.Web.UI.Page
    Protected g As ExDataGrid
    Protected Log As Label

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' This runs on postback only and reads the non-public ExpandedClientIDs by name through
        ' reflection, before DataBind. If that property is renamed, GetProperty returns Nothing
        ' and the page fails with a null reference.
        If IsPostBack Then Log.Text = "Expanded=" & CStr(GetType(ExDataGrid).GetProperty("ExpandedClientIDs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(g, Nothing))
        Dim t As New DataTable
        t.Columns.Add("Name")
        t.Columns.Add("City")
        t.Columns.Add("Zip")
        ' There are two rows, so the grid renders a group icon whose id the ExGrid test posts
        ' back.
        t.Rows.Add("Ann", "Oslo", "0150")
        t.Rows.Add("Bob", "Bergen", "5003")
        g.DataSource = t
        g.DataBind()
    End Sub
End Class

Public Class MaskedPage
    Inherits System.Web.UI.Page
    Protected Phone As MaskedTextBox
    Protected Log As Label

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' TextChanged is raised after Load, so its entry follows the "Valid=" entry written below.
        ' For example, the test expects "Valid=True;Changed=(555) 123-4567;Raw=5551234567;".
        AddHandler Phone.TextChanged, Sub(s, a) Log.Text &= "Changed=" & Phone.Text & ";Raw=" & Phone.GetRawText() & ";"
        If IsPostBack Then
            ' Validate must run first, because Page.IsValid throws if read before any validation
            ' has run.
            Validate()
            Log.Text &= "Valid=" & IsValid & ";"
        End If
    End Sub
End Class

Public Class MsgBoxPage
    Inherits System.Web.UI.Page
    Protected MB1 As MessageBox
    Protected Ask As LinkButton
    Protected Log As Label

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' The handler logs the button from the event and ClickedButton side by side. A posted
        ' "4|Bob" is expected to give "Click=Button4;Clicked=Button4;Input=Bob;".
        AddHandler MB1.Click, Sub(s, a) Log.Text &= "Click=" & a.Button.ToString() & ";Clicked=" & MB1.ClickedButton.ToString() & ";Input=" & MB1.InputText & ";"
        If Not IsPostBack Then
            ' The vbLf and apostrophe in this text come out in the startup script as "<br />" and
            ' "\'", which the MessageBox test checks.
            MB1.Show("Your name?" & vbLf & "It's asked once.", "Question", _
                MessageBoxDisplayElements.ElementButton3 Or MessageBoxDisplayElements.ElementButton4 Or MessageBoxDisplayElements.ElementInputBox, _
                MessageBoxDisplayStyle.DisplayDHTMLModal, MessageBoxPostbackOptions.PostbackAlways, "Ann", False)
            ' Both Show calls happen on the first GET only. This second one ties "Sure?" to Ask,
            ' and the test finds its show call, naming 'Ask', in an OnClick attribute.
            MB1.Show("Sure?", Ask)
        End If
    End Sub
End Class

Public Class SignPage
    Inherits System.Web.UI.Page
    Protected S1 As SignName
    Protected Log As Label

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If IsPostBack Then
            Log.Text = "Hex=" & S1.signatureHex & ";"
            ' What an application keeps for DisplayImage.aspx, which the View mode shows.
            Session("SignatureCoordinate") = S1.SignatureCoordinate
            Session("SignatureSize") = New Drawing.Size(S1.SignatureWidth, S1.SignatureHeight)
            ' The mode is switched only after the session is filled, so the postback response
            ' carries the DisplayImage.aspx img tag, 100 by 40 in the test.
            S1.DisplayMode = SignName.DisplayModeEnum.View
        End If
    End Sub
End Class

Public Class AlbumPage
    Inherits System.Web.UI.Page
    Protected A1 As SmartPhotoAlbum

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Unlike the other pages, DataSource is set before MyBase.OnLoad, so anything handling the
        ' page's Load event already finds the table.
        Dim t As New DataTable
        For Each c As String In New String() {"id", "type", "length", "awidth", "aheight", "width", "height", "details"}
            t.Columns.Add(c)
        Next
        ' Text columns take the default String type. Only the thumb and content columns hold byte
        ' arrays, which the album answers with as photo bodies.
        t.Columns.Add("thumb", GetType(Byte()))
        t.Columns.Add("content", GetType(Byte()))
        ' Row 1's length "4" matches its four content bytes, and its thumb has two bytes. The
        ' tests expect PhotoID=1 to return {1,2,3,4} and PhotoID=2 with thumb=true to return {5}.
        ' "Sea & sky" must come back intact through the album's XML.
        t.Rows.Add("1", "image/png", "4", "8", "8", "80", "80", "Sea & sky", New Byte() {1, 2}, New Byte() {1, 2, 3, 4})
        t.Rows.Add("2", "image/png", "3", "8", "8", "80", "80", "Hills", New Byte() {5}, New Byte() {5, 6, 7})
        A1.DataSource = t
        MyBase.OnLoad(e)
    End Sub
End Class

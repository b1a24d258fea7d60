Imports System.Data
Imports System.Text
Imports System.Web.Hosting
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MimeVex.Common

Public Class UIFactoryTests
    ''' <summary>
    ''' Every control ID has four letters, then "Dy", then a column name from position six; for
    ''' example, curbDyPrice maps to Price. Page_Load fills the controls from the one-row table,
    ''' then applies op=lock or op=clear if asked. It reads the controls back and prints the keys in
    ''' ordinal order, with UIStatic as status.
    ''' </summary>
    Private Const FormPage As String =
        "<%@ Page Language=""C#"" %>" & vbLf &
        "<%@ Import Namespace=""System.Data"" %>" & vbLf &
        "<%@ Import Namespace=""MimeVex.Common"" %>" & vbLf &
        "<%@ Register TagPrefix=""mv"" Namespace=""MimeVex.Web.UI"" Assembly=""MimeVex"" %>" & vbLf &
        "<%@ Register TagPrefix=""vb"" Namespace=""MimeVex.Web.UI.VB"" Assembly=""MimeVex"" %>" & vbLf &
        "<%@ Register TagPrefix=""tb"" Namespace=""MimeVex.Web.UI.Toolbar"" Assembly=""MimeVex"" %>" & vbLf &
        "<script runat=""server"">" & vbLf &
        "void Page_Load(object sender, EventArgs e) {" & vbLf &
        "  DataTable t = new DataTable();" & vbLf &
        "  t.Columns.Add(""Born"", typeof(DateTime)); t.Columns.Add(""Price"", typeof(decimal)); t.Columns.Add(""Count"", typeof(decimal));" & vbLf &
        "  t.Columns.Add(""Rate"", typeof(decimal)); t.Columns.Add(""Note""); t.Columns.Add(""Body""); t.Columns.Add(""City""); t.Columns.Add(""Name""); t.Columns.Add(""Kind"");" & vbLf &
        "  t.Rows.Add(new DateTime(2020, 5, 17), 12.5m, 3m, 0.25m, ""memo"", ""<b>hi</b>"", ""Oslo"", ""Ann"", ""b"");" & vbLf &
        "  Hashtable r = UIFactory.UIFactory_Set(this, t);" & vbLf &
        "  if (Request.QueryString[""op""] == ""lock"") r = UIFactory.UIFactory_ReadOnly(this);" & vbLf &
        "  if (Request.QueryString[""op""] == ""clear"") r = UIFactory.UIFactory_Clear(this);" & vbLf &
        "  Hashtable g = UIFactory.UIFactory_Get(this);" & vbLf &
        "  ArrayList keys = new ArrayList(g.Keys); keys.Sort(StringComparer.Ordinal);" & vbLf &
        "  string s = ""status="" + r[""UIStatic""] + "";"";" & vbLf &
        "  foreach (string k in keys) s += k + ""="" + (g[k] is DateTime ? ((DateTime)g[k]).ToString(""yyyy-MM-dd"") : Convert.ToString(g[k], System.Globalization.CultureInfo.InvariantCulture)) + "";"";" & vbLf &
        "  result.Text = ""<pre>"" + HttpUtility.HtmlEncode(s) + ""</pre>"";" & vbLf &
        "}" & vbLf &
        "</script>" & vbLf &
        "<html><body><form id=""f"" runat=""server"">" & vbLf &
        "<mv:Calendar id=""calnDyBorn"" runat=""server"" ControlType=""Picker"" />" & vbLf &
        "<mv:CurrencyBox id=""curbDyPrice"" runat=""server"" />" & vbLf &
        "<mv:NumberBox id=""numbDyCount"" runat=""server"" />" & vbLf &
        "<mv:PercentBox id=""pctbDyRate"" runat=""server"" />" & vbLf &
        "<tb:ToolbarTextBox id=""tbtbDyNote"" runat=""server"" />" & vbLf &
        "<vb:WebEditor id=""edtbDyBody"" runat=""server"" />" & vbLf &
        "<vb:MultiColumnComboBox id=""mccbDyCity"" runat=""server"" />" & vbLf &
        "<asp:TextBox id=""txtbDyName"" runat=""server"" />" & vbLf &
        "<asp:DropDownList id=""ddlbDyKind"" runat=""server""><asp:ListItem>a</asp:ListItem><asp:ListItem>b</asp:ListItem></asp:DropDownList>" & vbLf &
        "</form><asp:Literal id=""result"" runat=""server"" /></body></html>"

    <Fact>
    Public Sub PageFormIsFilledReadLockedAndClearedFromARow()
        Dim dir As String = SiteHost.NewFolder("uifactory-site", Nothing)
        Dim host As SiteHost = Nothing
        Try
            ' A minimal web.config; the assemblies come from bin/, which NewFolder has already
            ' filled.
            File.WriteAllText(Path.Combine(dir, "web.config"), "<?xml version=""1.0""?><configuration><system.web><compilation debug=""false"" /></system.web></configuration>")
            File.WriteAllText(Path.Combine(dir, "Form.aspx"), FormPage)
            host = CType(HostedApp.Create(GetType(SiteHost), dir), SiteHost)

            Dim filled As String = Body(host, "")
            ' Every request is a fresh GET, so Page_Load fills the form from the row again each
            ' time. Ordinal sorting puts the capitalised keys before errMsg. Body keeps its raw
            ' markup, which shows encoded here only because the page encodes the whole summary.
            Assert.Contains("status=True;Body=&lt;b&gt;hi&lt;/b&gt;;Born=2020-05-17;City=Oslo;Count=3;Kind=b;Name=Ann;Note=memo;Price=12.5;Rate=0.25;UIStatic=True;errMsg=;", filled)
            Assert.Contains("value=""2020-05-17""", filled)
            Assert.Contains("&lt;b&gt;hi&lt;/b&gt;</textarea>", filled)
            Assert.Contains("<option selected=""selected"" value=""b"">", filled)
            ' A plain fill must leave every control editable.
            Assert.DoesNotContain("disabled", filled)

            Dim locked As String = Body(host, "op=lock")
            Assert.Contains("status=True;", locked)
            ' Some controls are locked by disabling them, as a disabled attribute or the
            ' aspNetDisabled class; the boxes below are made read-only instead. The combo box's
            ' editable part is the child posted as mccbDyCity$ctl00.
            For Each name As String In New String() {"calnDyBorn", "tbtbDyNote", "edtbDyBody", "ddlbDyKind"}
                Assert.Matches("disabled|aspNetDisabled", Tag(locked, name))
            Next
            For Each name As String In New String() {"curbDyPrice", "numbDyCount", "pctbDyRate", "txtbDyName", "mccbDyCity$ctl00"}
                Assert.Contains("readonly=", Tag(locked, name))
            Next

            Dim cleared As String = Body(host, "op=clear")
            ' Clearing empties the text fields and zeroes the numbers. The date picker falls back
            ' to today's date and the drop-down still reports b.
            Assert.Contains("status=True;Body=;Born=" & Date.Now.ToString("yyyy-MM-dd") & ";City=;Count=0;Kind=b;Name=;Note=;Price=0;Rate=0;", cleared)
        Finally
            ' The host is unloaded before its folder is deleted, even when an assertion fails.
            If host IsNot Nothing Then HostedApp.Unload(host)
            Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>
    ''' r holds status, content type and body bytes. The body text is the failure message, so a
    ''' non-200 answer shows the error page.
    ''' </summary>
    Private Shared Function Body(ByVal host As SiteHost, ByVal query As String) As String
        Dim r As Object() = host.Get("Form.aspx", query)
        Dim text As String = Encoding.UTF8.GetString(CType(r(2), Byte()))
        Assert.True(200 = CInt(r(0)), text)
        Return text
    End Function

    ''' <summary>The start tag of the form element posted under name.</summary>
    Private Shared Function Tag(ByVal html As String, ByVal name As String) As String
        ' Matches the first tag whose name attribute equals name exactly. It returns an empty
        ' string when there is none, which then fails the caller's assertion.
        Return System.Text.RegularExpressions.Regex.Match(html, "<[^>]* name=""" & System.Text.RegularExpressions.Regex.Escape(name) & """[^>]*>").Value
    End Function

    ''' <summary>A page-like tree: root > form > the given controls.</summary>
    Private Shared Function Form(ByVal ParamArray controls As Control()) As Control
        ' The controls end up as grandchildren of root, which is the level where UIFactory starts
        ' collecting.
        Dim root As New Control()
        Dim panel As New Panel()
        root.Controls.Add(panel)
        For Each c As Control In controls
            panel.Controls.Add(c)
        Next
        Return root
    End Function

    Private Shared Function Box(ByVal id As String) As TextBox
        Return New TextBox() With {.ID = id}
    End Function

    ''' <summary>
    ''' Takes column name and value pairs: ("Name", "Ann") gives one string column Name and one row
    ''' holding Ann.
    ''' </summary>
    Private Shared Function Row(ByVal ParamArray pairs As String()) As DataTable
        Dim t As New DataTable()
        For i As Integer = 0 To pairs.Length - 1 Step 2
            t.Columns.Add(pairs(i))
        Next
        Dim values As New List(Of Object)()
        For i As Integer = 1 To pairs.Length - 1 Step 2
            values.Add(pairs(i))
        Next
        t.Rows.Add(values.ToArray())
        Return t
    End Function

    <Fact>
    Public Sub ControlsMapToColumnsByDAtIndexFourAndTheIdFromIndexSix()
        ' Position four decides the match in either case: txtbdyCity is filled like txtbDyName,
        ' while txtbXyNote is ignored even though the row has a Note column.
        Dim name As TextBox = Box("txtbDyName"), city As TextBox = Box("txtbdyCity"), other As TextBox = Box("txtbXyNote")
        Dim page As Control = Form(name, city, other)
        UIFactory.UIFactory_Set(page, Row("Name", "Ann", "City", "Oslo", "Note", "x"))
        Assert.Equal("Ann", name.Text)
        Assert.Equal("Oslo", city.Text)
        Assert.Equal("", other.Text)

        Dim got As Hashtable = UIFactory.UIFactory_Get(page)
        ' Only the two mapped boxes are read back, plus the UIStatic and errMsg entries. Ordinal
        ' order puts "UIStatic" before "errMsg".
        Assert.Equal(New String() {"City", "Name", "UIStatic", "errMsg"}, got.Keys.Cast(Of String)().OrderBy(Function(k) k, StringComparer.Ordinal).ToArray())
    End Sub

    <Fact>
    Public Sub AMaskedTextBoxIsReadOnceUnderItsOwnId()
        Dim masked As New MimeVex.Web.UI.MaskedTextBox() With {.ID = "mtxbDyPhone", .Text = "555"}
        Dim page As Control = Form(masked)
        ' A page builds the box's children (and renames the box) at Init; reading ClientID does the same here.
        Assert.Equal("mtxbDyPhone", masked.ClientID)
        Dim got As Hashtable = UIFactory.UIFactory_Get(page)
        ' The box's child controls would otherwise be read too. A second read of the same column
        ' is a failure, so UIStatic would be False with the reason in errMsg.
        Assert.True(CBool(got("UIStatic")), CStr(got("errMsg")))
        Assert.Equal("555", got("Phone"))
    End Sub

    <Fact>
    Public Sub UIStaticReportsFailuresAndEmptyTablesChangeNothing()
        ' Two controls map to the same column, Name, so the read fails. The key is still in the
        ' result, and errMsg names the column.
        Dim page As Control = Form(Box("txtaDyName"), Box("txtbDyName"))
        Dim got As Hashtable = UIFactory.UIFactory_Get(page)
        Assert.False(CBool(got("UIStatic")))
        Assert.Contains("Name", CStr(got("errMsg")))
        Assert.True(got.ContainsKey("Name"))

        Dim count As New MimeVex.Web.UI.NumberBox() With {.ID = "numbDyCount"}
        ' "many" cannot go into a NumberBox. The failure is reported through UIStatic and errMsg
        ' rather than thrown.
        Dim set1 As Hashtable = UIFactory.UIFactory_Set(Form(count), Row("Count", "many"))
        Assert.False(CBool(set1("UIStatic")))
        Assert.NotEqual("", CStr(set1("errMsg")))

        Dim name As TextBox = Box("txtbDyName")
        Dim empty As DataTable = Row("Name", "Ann")
        empty.Rows.Clear()
        ' With no row there is nothing to set, and Set returns an empty table without even a
        ' UIStatic entry.
        Assert.Equal(0, UIFactory.UIFactory_Set(Form(name), empty).Count)
        Assert.True(CBool(UIFactory.UIFactory_Set(Form(name), Row("Name", "Ann"))("UIStatic")))
    End Sub

    <Fact>
    Public Sub ClearingAPageWithAFileInputStillClearsTheRest()
        Dim name As TextBox = Box("txtbDyName")
        name.Text = "Ann"
        ' A file input holds no value to clear, yet Clear still succeeds and empties the text box
        ' next to it.
        Dim page As Control = Form(name, New System.Web.UI.HtmlControls.HtmlInputFile() With {.ID = "filbDyFile"})
        Assert.True(CBool(UIFactory.UIFactory_Clear(page)("UIStatic")))
        Assert.Equal("", name.Text)
    End Sub

    <Fact>
    Public Sub CollectingStartsAtThePagesGrandchildrenAndSkipsHiddenOnes()
        Dim top As TextBox = Box("txtbDyName"), deep As TextBox = Box("txtbDyCity"), hidden As TextBox = Box("txtbDyNote")
        Dim page As Control = Form()
        ' top sits beside the panel as a direct child of root, above the level where collecting
        ' starts, so it stays empty.
        page.Controls.Add(top)
        Dim inner As New Panel() With {.ID = "pnlInner"}
        inner.Controls.Add(deep)
        ' deep is nested one panel further down and is still reached, while hidden sits in an
        ' invisible panel and is skipped.
        page.Controls(0).Controls.Add(inner)
        Dim off As New Panel() With {.ID = "pnlOff", .Visible = False}
        off.Controls.Add(hidden)
        page.Controls(0).Controls.Add(off)

        UIFactory.UIFactory_Set(page, Row("Name", "Ann", "City", "Oslo", "Note", "memo"))
        Assert.Equal("", top.Text)
        Assert.Equal("Oslo", deep.Text)
        Assert.Equal("", hidden.Text)
    End Sub
End Class

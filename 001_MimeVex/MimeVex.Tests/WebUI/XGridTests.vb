Imports System.Xml

''' <summary>
''' The Ajax grid on WebUI/Site/XGrid.aspx, run in-process: the first render, GET callbacks
''' (paging, sorting) and SAVE callbacks.
''' </summary>
Public Class XGridTests
    Implements IClassFixture(Of PageHost)

    Private ReadOnly _host As PageHost

    Public Sub New(ByVal host As PageHost)
        _host = host
    End Sub

    ''' <summary>
    ''' Loads the callback XML, selects each ntb:e row under the data of the datasource with id
    ''' _default in document order, and joins that row's attribute named by letter with commas. A
    ''' row without the attribute adds an empty value. In the first test, letter "b" over the served
    ''' page yields "Dee,Cid".
    ''' </summary>
    Private Shared Function Cells(ByVal xml As String, ByVal letter As String) As String
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ' An XPath name with a prefix only resolves through a namespace manager, so the ntb prefix
        ' is bound here to the grid's namespace URI.
        ns.AddNamespace("ntb", MimeVex.Web.UI.XGrid.XmlNamespace.Uri)
        Dim values As New List(Of String)
        For Each e As XmlElement In doc.SelectNodes("//ntb:datasource[@id='_default']/ntb:data/ntb:e", ns)
            values.Add(e.GetAttribute(letter))
        Next
        Return String.Join(",", values)
    End Function

    <Fact>
    Public Sub GetCallbackServesTheRequestedSortedPage()
        ' Request returns an array whose element 1 is checked as the content type and element 2 as
        ' the body. With Name sorted descending, the page starting at record index 1 with size 2
        ' is expected to be Dee then Cid.
        Dim r As String() = _host.Request("GET", "XGrid.aspx", "RequestType=GET&GridId=g&StartRecordIndex=1&PageSize=2&SortColumn=Name&SortDirection=desc&TableId=_default")
        ' The body is the assertion message, so a wrong content type shows what was actually
        ' served.
        Assert.True(r(1).StartsWith("text/xml"), r(2))
        Assert.Equal("Dee,Cid", Cells(r(2), "b"))
        ' The served data element lists its column names joined by "|".
        Assert.Contains("fieldnames=""Id|Name""", r(2))
    End Sub

    <Fact>
    Public Sub CallbackForAnotherGridGetsThePage()
        ' A GET callback naming a grid other than g is expected to get the full HTML page, with
        ' its post form and grid markup, instead of XML.
        Dim r As String() = _host.Request("GET", "XGrid.aspx", "RequestType=GET&GridId=other&StartRecordIndex=0&PageSize=2&TableId=_default")
        Assert.StartsWith("text/html", r(1))
        Assert.Contains("<form method=""post""", r(2))
        Assert.Contains("<ntb:grid ", r(2))
    End Sub

    <Fact>
    Public Sub SaveCallbackHandsTheEditedRowsToSaveData()
        ' The posted grid XML holds two rows for datasource _default, each with an xi index and
        ' the a and b columns. The second row carries xac='u' and the name Bobby.
        Dim body As String = "<ntb:grid xmlns:ntb='" & MimeVex.Web.UI.XGrid.XmlNamespace.Uri & "' id='g'><ntb:datasources><ntb:datasource id='_default'><ntb:data>" & _
            "<ntb:e xi='0' a='1' b='Ann'/><ntb:e xi='1' a='2' b='Bobby' xac='u'/></ntb:data></ntb:datasource></ntb:datasources></ntb:grid>"
        Dim r As String() = _host.Request("POST", "XGrid.aspx", "RequestType=SAVE&GridId=g", body, "text/xml")
        Assert.True(r(1).StartsWith("text/xml"), r(2))
        ' The SAVE response echoes the rows back with the posted names.
        Assert.Equal("Ann,Bobby", Cells(r(2), "b"))
        ' A separate GET, sorted by Id ascending, must show Bobby too. This checks that the save
        ' outlasts its own request on the shared host.
        Dim page As String = _host.Get("XGrid.aspx", "RequestType=GET&GridId=g&StartRecordIndex=0&PageSize=2&SortColumn=Id&SortDirection=asc&TableId=_default")
        Assert.Equal("Ann,Bobby", Cells(page, "b"))
    End Sub
End Class

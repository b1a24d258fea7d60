Imports MimeVex.Web.UI

Public Class MenuWebServiceResponseTests
    <Fact>
    Public Sub ItemsGivesKeyValuePairsWithChildrenUnderNodes()
        Dim parent As New MenuItem
        parent.Text = "Grid"
        Dim child As New MenuItem
        child.NavigateUrl = "~/g.aspx"
        parent.Items.Add(child)
        Dim response As New MenuWebServiceResponse
        response.AddItem(parent)

        ' Each menu item becomes an ArrayList of two-element {name, value} arrays; children sit
        ' under a "Nodes" pair whose value is an ArrayList of the same shape.
        Dim items As ArrayList = response.Items
        Assert.Equal(1, items.Count)
        Dim props As ArrayList = CType(items(0), ArrayList)
        Assert.Equal(New Object() {"Text", "Grid"}, props(0))
        Dim nodes As Object() = CType(props(1), Object())
        Assert.Equal("Nodes", nodes(0))
        Dim childProps As ArrayList = CType(CType(nodes(1), ArrayList)(0), ArrayList)
        Assert.Equal(New Object() {"NavigateUrl", "~/g.aspx"}, childProps(0))
        ' The child sets only NavigateUrl, and only that pair appears, so properties left unset
        ' are not written.
        Assert.Equal(1, childProps.Count)
    End Sub
End Class

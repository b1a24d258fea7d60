Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Xml
Imports MimeVex.GoWeb
Imports MimeVex.GoWeb.Layout
Imports MimeVex.GoWeb.Instruments
Imports MimeVex.GoWeb.Svg

''' <summary>
''' The offline GoWeb jobs: build a diagram, undo/redo, layouts, bitmap and SVG export, gauges.
''' </summary>
Public Class GoWebJobsTests

    ''' <summary>
    ''' Builds a 60x30 rectangle at (x, y), a text centred on it, and an invisible port with the
    ''' rectangle's bounds, so links attach at the rectangle's edges. The children are added in that
    ''' order, so a(1) is the text and the port comes last, on top. With doc Nothing the node is
    ''' returned without being added anywhere.
    ''' </summary>
    Friend Shared Function MakeNode(ByVal doc As GoDocument, ByVal text As String, ByVal x As Single, ByVal y As Single) As GoNode
        Dim n As New GoNode()
        Dim r As New GoRectangle()
        r.Bounds = New RectangleF(x, y, 60, 30)
        r.Brush = Brushes.LightBlue
        n.Add(r)
        Dim t As New GoText()
        t.Text = text
        t.Center = r.Center
        n.Add(t)
        Dim p As New GoPort()
        p.Bounds = r.Bounds
        p.Style = GoPortStyle.Invisible
        n.Add(p)
        If doc IsNot Nothing Then doc.Add(n)
        Return n
    End Function

    ''' <summary>
    ''' Returns the first port the node lists, or Nothing for a node without ports. Nodes from
    ''' MakeNode have exactly one port.
    ''' </summary>
    Friend Shared Function PortOf(ByVal n As GoNode) As GoPort
        For Each p As IGoPort In n.Ports
            Return CType(p, GoPort)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Both ports are set before the link is added, so the link joins the document already
    ''' connected. The ToArrow setting gives it the closed arrowhead that the SVG test counts as a
    ''' second path.
    ''' </summary>
    Friend Shared Function Connect(ByVal doc As GoDocument, ByVal a As GoNode, ByVal b As GoNode) As GoLink
        Dim l As New GoLink()
        l.ToArrow = True
        l.FromPort = PortOf(a)
        l.ToPort = PortOf(b)
        doc.Add(l)
        Return l
    End Function

    <Fact>
    Public Sub BuildADiagram()
        Dim doc As New GoDocument()
        ' Every Changed hint the document raises is recorded here, and the end of the test checks
        ' that both insertion and change hints were seen.
        Dim hints As New List(Of Integer)
        AddHandler doc.Changed, Sub(s, e) hints.Add(e.Hint)
        Dim a As GoNode = MakeNode(doc, "Alpha", 10, 10)
        Dim b As GoNode = MakeNode(doc, "Beta", 200, 120)
        Dim l As GoLink = Connect(doc, a, b)

        Dim list As New GoListGroup()
        For Each s As String In New String() {"one", "two", "three"}
            Dim t As New GoText()
            t.Text = s
            list.Add(t)
        Next
        list.Position = New PointF(10, 200)
        doc.Add(list)

        ' The count is four top-level objects: two nodes, the link and the list group. The three
        ' texts inside the group are not counted at document level.
        Assert.Equal(4, doc.Count)
        Assert.Same(doc.DefaultLayer, a.Layer)
        Assert.Same(doc, l.Document)
        Assert.Same(b, l.ToNode)
        ' The link that ends at b is expected among b's SourceLinks.
        Assert.Contains(CType(l, IGoLink), CType(b.SourceLinks, IEnumerable).Cast(Of IGoLink)())
        ' The link runs from the edge of a's port to the edge of b's port.
        Assert.True(l.PointsCount >= 2)
        ' b at (200,120) lies below a at (10,10). So the link should leave a's port at its bottom
        ' edge, y = 40, and enter b's port at its top edge, y = 120, compared to one decimal
        ' place.
        Assert.Equal(PortOf(a).Bounds.Bottom, l.GetPoint(0).Y, 1)
        Assert.Equal(PortOf(b).Bounds.Top, l.GetPoint(l.PointsCount - 1).Y, 1)
        ' The list group stacks its items vertically.
        Dim items As GoObject() = list.CopyArray()
        ' Each item's top may not be above the previous item's bottom, so the items may have gaps
        ' between them but never overlap.
        Assert.True(items(1).Top >= items(0).Bottom)
        Assert.True(items(2).Top >= items(1).Bottom)
        ' Moving a node moves its parts and re-routes its link.
        Dim oldEnd As PointF = l.GetPoint(0)
        ' Only the node moves, 40 to the right. The link's first point must follow by more than
        ' 20, which shows the link re-routed after its port moved.
        a.Position = New PointF(a.Left + 40, a.Top)
        Assert.True(l.GetPoint(0).X > oldEnd.X + 20)
        Assert.Contains(GoDocument.InsertedLayerObject, hints)
        Assert.Contains(GoDocument.ChangedObject, hints)
        ' ComputeBounds is expected to cover every top-level object, checked here with the
        ' farthest node, b.
        Dim bounds As RectangleF = doc.ComputeBounds()
        Assert.True(bounds.Contains(b.Bounds))
    End Sub

    <Fact>
    Public Sub UndoAndRedoATransaction()
        Dim doc As New GoDocument()
        doc.UndoManager = New GoUndoManager()
        Dim a As GoNode = MakeNode(doc, "Alpha", 10, 10)
        ' Index 1 is the GoText because MakeNode adds the rectangle, the text and then the port.
        Dim t As GoText = CType(a(1), GoText)
        ' A move, a text change and an insertion go into one named transaction, so one Undo
        ' reverts all three and one Redo reapplies them.
        doc.StartTransaction()
        a.Position = New PointF(100, 100)
        t.Text = "Renamed"
        Dim extra As New GoEllipse()
        doc.Add(extra)
        doc.FinishTransaction("edit")
        Assert.True(doc.CanUndo())

        doc.UndoManager.Undo()
        Assert.Equal(New PointF(10, 10), a.Position)
        Assert.Equal("Alpha", t.Text)
        ' Undoing the insertion takes the ellipse out again, so it no longer has a document.
        Assert.Null(extra.Document)
        Assert.True(doc.CanRedo())

        doc.UndoManager.Redo()
        Assert.Equal(New PointF(100, 100), a.Position)
        Assert.Equal("Renamed", t.Text)
        Assert.Same(doc, extra.Document)
    End Sub

    ''' <summary>
    ''' Makes seven nodes, all stacked at (0,0), and links each node i to node (i-1)\2, which gives
    ''' a binary tree. Nodes 1 and 2 hang under 0, nodes 3 and 4 under 1, and nodes 5 and 6 under 2.
    ''' For example, i = 5 gives (5-1)\2 = 2.
    ''' </summary>
    Private Shared Function MakeTree(ByVal doc As GoDocument) As List(Of GoNode)
        Dim nodes As New List(Of GoNode)
        For i As Integer = 0 To 6
            nodes.Add(MakeNode(doc, "N" & i, 0, 0))
        Next
        For i As Integer = 1 To 6
            Connect(doc, nodes((i - 1) \ 2), nodes(i))
        Next
        Return nodes
    End Function

    <Fact>
    Public Sub TreeLayoutPutsEachLevelBelowItsParent()
        Dim doc As New GoDocument()
        Dim nodes As List(Of GoNode) = MakeTree(doc)
        Dim lay As New GoLayoutTree()
        lay.Document = doc
        ' At 90 degrees the test expects each generation to grow downward, below its parent.
        lay.Angle = 90
        lay.PerformLayout()
        For i As Integer = 1 To 6
            Assert.True(nodes(i).Top > nodes((i - 1) \ 2).Bottom, "child " & i & " below its parent")
        Next
        ' Nodes 3 and 6 are grandchildren of node 0 under different parents, yet they share one
        ' level, so their tops must match.
        Assert.Equal(nodes(3).Top, nodes(6).Top, 1)
        AssertNoOverlap(nodes)
    End Sub

    <Fact>
    Public Sub ForceDirectedLayoutSeparatesNodes()
        Dim doc As New GoDocument()
        Dim nodes As List(Of GoNode) = MakeTree(doc)
        Dim lay As New GoLayoutForceDirected()
        lay.Document = doc
        Dim progressed As Boolean = False
        AddHandler lay.Progress, Sub(s, e) progressed = True
        ' All nodes start on the same spot, so this layout must push them apart. It must also
        ' raise Progress at least once while it runs.
        lay.PerformLayout()
        AssertNoOverlap(nodes)
        Assert.True(progressed)
    End Sub

    <Fact>
    Public Sub RandomLayoutStaysInsideItsArea()
        Dim doc As New GoDocument()
        Dim nodes As List(Of GoNode) = MakeTree(doc)
        Dim lay As New GoLayoutRandom()
        lay.Document = doc
        ' The checks below allow each centre to reach one node size plus one pixel past this area:
        ' 500 + 60 + 1 = 561 and 400 + 30 + 1 = 431.
        lay.MinX = 0 : lay.MinY = 0 : lay.MaxX = 500 : lay.MaxY = 400
        lay.PerformLayout()
        Dim distinct As New HashSet(Of PointF)
        For Each n As GoNode In nodes
            distinct.Add(n.Position)
            Assert.InRange(n.Center.X, -1.0F, 561.0F)
            Assert.InRange(n.Center.Y, -1.0F, 431.0F)
        Next
        ' At least two distinct positions show the nodes were not all left on one point.
        Assert.True(distinct.Count > 1)
    End Sub

    ''' <summary>
    ''' Checks every pair once. An intersection area below 1 lets nodes touch at an edge but not
    ''' overlap.
    ''' </summary>
    Private Shared Sub AssertNoOverlap(ByVal nodes As List(Of GoNode))
        For i As Integer = 0 To nodes.Count - 1
            For j As Integer = i + 1 To nodes.Count - 1
                Dim r As RectangleF = nodes(i).Bounds
                r.Intersect(nodes(j).Bounds)
                Assert.True(r.Width * r.Height < 1, "nodes " & i & " and " & j & " overlap")
            Next
        Next
    End Sub

    ''' <summary>
    ''' Samples every second pixel in each direction, so the count is roughly a quarter of the true
    ''' number. A pixel counts when any channel is below 200, which ignores white and near-white
    ''' antialiasing.
    ''' </summary>
    Private Shared Function CountNonWhite(ByVal bmp As Bitmap) As Integer
        Dim n As Integer = 0
        For x As Integer = 0 To bmp.Width - 1 Step 2
            For y As Integer = 0 To bmp.Height - 1 Step 2
                Dim c As Color = bmp.GetPixel(x, y)
                If c.R < 200 OrElse c.G < 200 OrElse c.B < 200 Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub BitmapExportPaintsTheDiagram()
        Dim doc As New GoDocument()
        Dim a As GoNode = MakeNode(doc, "Alpha", 20, 20)
        Dim b As GoNode = MakeNode(doc, "Beta", 200, 150)
        Connect(doc, a, b)
        Dim view As New GoView(doc)
        view.Width = System.Web.UI.WebControls.Unit.Pixel(320)
        view.Height = System.Web.UI.WebControls.Unit.Pixel(240)
        ' With no scroll margin, document coordinates equal bitmap pixels. (25,22) falls inside
        ' a's rectangle, which spans 20..80 by 20..50, clear of its centred text. (150,20) lies in
        ' the empty gap between a and b.
        view.ScrollMarginSize = New Size(0, 0)
        Dim bmp As Bitmap = view.GetBitmap()
        Assert.Equal(320, bmp.Width)
        ' The node's fill shows where the node is, and the background stays white.
        Dim inside As Color = bmp.GetPixel(25, 22)
        Assert.Equal(Color.LightBlue.ToArgb(), inside.ToArgb())
        Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(150, 20).ToArgb())
        ' A dark pixel on the link between the two nodes.
        Dim dark As Boolean = False
        Dim lnk As GoLink = CType(doc.LinksLayer.Last, GoLink)
        ' Midpoint of the link's first segment. A 3x3 neighbourhood with a red value below 128
        ' allows for antialiasing and rounding of the thin line.
        Dim mid As PointF = New PointF((lnk.GetPoint(0).X + lnk.GetPoint(1).X) / 2, (lnk.GetPoint(0).Y + lnk.GetPoint(1).Y) / 2)
        For dx As Integer = -1 To 1
            For dy As Integer = -1 To 1
                If bmp.GetPixel(CInt(mid.X) + dx, CInt(mid.Y) + dy).R < 128 Then dark = True
            Next
        Next
        Assert.True(dark)

        Dim coll As New GoCollection()
        coll.Add(b)
        Dim part As Bitmap = view.GetBitmapFromCollection(coll)
        ' The bitmap of b alone should be about the node's 60-pixel width, with up to 10 pixels of
        ' slack for pens or padding.
        Assert.True(part.Width <= 70 AndAlso part.Width >= 60)
        Assert.True(CountNonWhite(part) > 100)
    End Sub

    <Fact>
    Public Sub SvgExportWritesTheObjects()
        Dim doc As New GoDocument()
        Dim a As GoNode = MakeNode(doc, "Alpha", 20, 20)
        Dim b As GoNode = MakeNode(doc, "Beta", 200, 150)
        Connect(doc, a, b)
        Dim view As New GoView(doc)
        view.Width = System.Web.UI.WebControls.Unit.Pixel(320)
        view.Height = System.Web.UI.WebControls.Unit.Pixel(240)
        Dim sb As New System.Text.StringBuilder()
        ' The Using block closes the writer before sb is read, so all buffered output reaches the
        ' string first.
        Using xw As XmlWriter = XmlWriter.Create(sb)
            Dim w As New GoSvgWriter(xw, view)
            w.Generate()
        End Using
        Dim x As New XmlDocument()
        x.LoadXml(sb.ToString())
        Dim ns As New XmlNamespaceManager(x.NameTable)
        ' The prefix s is bound to the SVG namespace because XPath needs a prefix to match
        ' namespaced elements.
        ns.AddNamespace("s", "http://www.w3.org/2000/svg")
        Assert.Equal("svg", x.DocumentElement.LocalName)
        Dim texts As New List(Of String)
        For Each t As XmlNode In x.SelectNodes("//s:text", ns)
            texts.Add(t.InnerText)
        Next
        Assert.Contains("Alpha", texts)
        Assert.Contains("Beta", texts)
        ' Nodes are groups of their parts; the link is a path followed by its closed arrowhead.
        Assert.Equal(2, x.SelectNodes("//s:g[s:g/s:rect]", ns).Count)
        Dim paths As XmlNodeList = x.SelectNodes("//s:path", ns)
        Assert.Equal(2, paths.Count)
        ' The link's line is the first path; the arrowhead's path data ends with Z, which closes
        ' the shape.
        Assert.EndsWith("Z", paths(1).Attributes("d").Value.Trim())
    End Sub

    <Fact>
    Public Sub GaugesPaintTheirValueAndUndoIt()
        Dim doc As New GoDocument()
        ' Here the undo manager exists before the meter is built, and the value change is then
        ' made in its own transaction.
        doc.UndoManager = New GoUndoManager()
        Dim m As New Meter()
        Dim linear As New GraduatedScaleLinear()
        ' A horizontal scale 100 units long at y = 20 maps values 0 to 100 along x from 0 to 100.
        linear.StartPoint = New PointF(0, 20)
        linear.EndPoint = New PointF(100, 20)
        m.Indicator = New IndicatorBar()
        m.Scale = linear
        m.Bounds = New RectangleF(10, 10, 200, 60)
        m.Minimum = 0
        m.Maximum = 100
        m.Value = 20
        doc.Add(m)
        Dim view As New GoView(doc)
        view.Width = System.Web.UI.WebControls.Unit.Pixel(240)
        view.Height = System.Web.UI.WebControls.Unit.Pixel(100)
        Dim coll As New GoCollection()
        coll.Add(m)
        Dim before As Bitmap = view.GetBitmapFromCollection(coll)
        Assert.True(CountNonWhite(before) > 50)

        doc.StartTransaction()
        m.Value = 80
        doc.FinishTransaction("value")
        Dim after As Bitmap = view.GetBitmapFromCollection(coll)
        ' Different sampled pixels after the value goes from 20 to 80 show that the indicator was
        ' repainted.
        Assert.NotEqual(Signature(before), Signature(after))
        doc.UndoManager.Undo()
        Assert.Equal(20.0, m.Value)

        Dim multi As New MultipleIndicatorMeter()
        multi.Scale = New GraduatedScaleElliptical()
        Dim needles As IndicatorNeedle() = {New IndicatorNeedle(), New IndicatorNeedle()}
        For Each n As IndicatorNeedle In needles
            ' Both needles share the meter's scale. Their bounds and pivot are read only after
            ' multi.Bounds is set, so they take the scale's placed bounds and centre.
            n.Scale = multi.Scale
            multi.AddIndicator(n)
        Next
        multi.Bounds = New RectangleF(10, 100, 120, 120)
        For Each n As IndicatorNeedle In needles
            n.Bounds = multi.Scale.Bounds
            n.PivotPoint = multi.Scale.Center
        Next
        needles(0).Value = 30
        needles(1).Value = 75
        doc.Add(multi)
        Dim c2 As New GoCollection()
        c2.Add(multi)
        Assert.True(CountNonWhite(view.GetBitmapFromCollection(c2)) > 20)
        ' The first needle points up-left (30 of 0..100 round a full circle), the second down-right.
        Dim img As Bitmap = view.GetBitmapFromCollection(c2)
        ' Converts the scale centre from document to bitmap coordinates by subtracting the origin
        ' of the collection's bounds. The pixel at the pivot is expected not to be light grey.
        Dim o As RectangleF = GoDocument.ComputeBounds(c2, view)
        Dim cx As Single = multi.Scale.Center.X - o.X, cy As Single = multi.Scale.Center.Y - o.Y
        Assert.NotEqual(img.GetPixel(CInt(cx), CInt(cy)).ToArgb(), Color.LightGray.ToArgb())
    End Sub

    ''' <summary>
    ''' Reads every third pixel in both directions. Masking with &amp;HFFFFFF keeps only the RGB
    ''' bits, so alpha differences do not change the string.
    ''' </summary>
    Private Shared Function Signature(ByVal bmp As Bitmap) As String
        Dim sb As New System.Text.StringBuilder()
        For x As Integer = 0 To bmp.Width - 1 Step 3
            For y As Integer = 0 To bmp.Height - 1 Step 3
                sb.Append(bmp.GetPixel(x, y).ToArgb() And &HFFFFFF).Append(",")
            Next
        Next
        Return sb.ToString()
    End Function

    <Fact>
    Public Sub ReplacingAnIndicatorKeepsTheOthers()
        Dim multi As New MultipleIndicatorMeter()
        Dim a As New IndicatorNeedle(), b As New IndicatorNeedle(), c As New IndicatorNeedle()
        multi.AddIndicator(a)
        multi.AddIndicator(b)
        ' SetIndicator replaces the indicator at index 0 in place, so the count stays at two and b
        ' keeps index 1.
        multi.SetIndicator(0, c)
        Assert.Equal(2, multi.IndicatorCount)
        Assert.Same(c, multi.GetIndicator(0))
        Assert.Same(b, multi.GetIndicator(1))
    End Sub

    <Fact>
    Public Sub TreeLayoutWithoutCompactionKeepsNodeSpacing()
        Dim doc As New GoDocument()
        Dim nodes As List(Of GoNode) = MakeTree(doc)
        Dim lay As New GoLayoutTree()
        lay.Document = doc
        lay.Angle = 90
        ' Without compaction, subtrees are not squeezed together, so sibling gaps should be at
        ' least NodeSpacing.
        lay.Compaction = GoLayoutTreeCompaction.None
        lay.PerformLayout()
        ' Every sibling after the first stands NodeSpacing away from the one before it.
        Assert.True(nodes(4).Left - nodes(3).Right >= lay.NodeSpacing - 1)
        Assert.True(nodes(2).Left - nodes(1).Right >= lay.NodeSpacing - 1)
    End Sub

End Class

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports MimeVex.GoWeb
Imports MimeVex.GoWeb.Instruments
Imports MimeVex.GoWeb.Svg

''' <summary>
''' The rules the GoWeb jobs rest on: change records and undo, bounds and picking, stroke
''' geometry, copying and the SVG generator chain.
''' </summary>
Public Class GoWebRulesTests

    ''' <summary>Changes made outside a transaction join the next one, so the undo manager comes last.</summary>
    Private Shared Sub StartUndo(ByVal doc As GoDocument)
        doc.UndoManager = New GoUndoManager()
    End Sub

    ''' <summary>
    ''' Wraps the change in a single transaction named "edit", so each call becomes exactly one undo
    ''' step.
    ''' </summary>
    Private Shared Sub Edit(ByVal doc As GoDocument, ByVal change As Action)
        doc.StartTransaction()
        change()
        doc.FinishTransaction("edit")
    End Sub

    <Fact>
    Public Sub EachKindOfRecordedValueUndoesAndRedoes()
        Dim doc As New GoDocument()
        Dim t As New GoText()
        t.Text = "x"
        Dim r As New GoRoundedRectangle()
        doc.Add(t)
        doc.Add(r)
        StartUndo(doc)
        ' The pen colour is kept so the undo check can compare against it after the pen object is
        ' replaced.
        Dim oldPen As Color = r.Pen.Color
        Edit(doc, Sub()
                      t.Visible = False                   ' Boolean in the values
                      t.FontSize = 20                     ' Single packed in a rectangle
                      t.Alignment = GoObject.Middle       ' Integer
                      r.Corner = New SizeF(3, 4)          ' SizeF packed in a rectangle
                      r.Pen = New Pen(Color.Red, 2)       ' shared pen info
                      r.Bounds = New RectangleF(5, 6, 7, 8) ' bounds
                  End Sub)
        ' The expected values after Undo are the defaults of the freshly made objects: font size
        ' 10, TopLeft, a 10x10 corner and bounds (0,0,10,10).
        doc.UndoManager.Undo()
        Assert.True(t.Visible)
        Assert.Equal(10.0F, t.FontSize)
        Assert.Equal(GoObject.TopLeft, t.Alignment)
        Assert.Equal(New SizeF(10, 10), r.Corner)
        Assert.Equal(oldPen.ToArgb(), r.Pen.Color.ToArgb())
        Assert.Equal(New RectangleF(0, 0, 10, 10), r.Bounds)
        doc.UndoManager.Redo()
        Assert.False(t.Visible)
        Assert.Equal(20.0F, t.FontSize)
        Assert.Equal(GoObject.Middle, t.Alignment)
        Assert.Equal(New SizeF(3, 4), r.Corner)
        Assert.Equal(Color.Red.ToArgb(), r.Pen.Color.ToArgb())
        ' PenWidth follows the width of the pen restored by Redo, here 2.
        Assert.Equal(2.0F, r.PenWidth)
        Assert.Equal(New RectangleF(5, 6, 7, 8), r.Bounds)
    End Sub

    <Fact>
    Public Sub ChildAndLayerRemovalsUndoToTheSameIndex()
        Dim doc As New GoDocument()
        Dim g As New GoGroup()
        Dim parts As GoObject() = {New GoRectangle(), New GoEllipse(), New GoRectangle()}
        For Each p As GoObject In parts
            g.Add(p)
        Next
        Dim a As New GoRectangle(), b As New GoRectangle()
        doc.Add(a)
        doc.Add(g)
        doc.Add(b)
        StartUndo(doc)
        ' Removes the group's middle child first, then the group itself from its layer. Both steps
        ' are one transaction.
        Edit(doc, Sub()
                      g.Remove(parts(1))
                      g.Remove()
                  End Sub)
        Assert.Null(g.Document)
        doc.UndoManager.Undo()
        ' After Undo the group is back at index 1, between a and b, and the removed child is back
        ' at index 1 with the group as its parent again.
        Assert.Equal(1, doc.DefaultLayer.IndexOf(g))
        Assert.Same(parts(1), g(1))
        Assert.Same(g, parts(1).Parent)
        doc.UndoManager.Redo()
        ' Redo takes the middle child out again, leaving two of the three parts.
        Assert.Equal(2, g.Count)
        Assert.False(doc.DefaultLayer.Contains(g))
    End Sub

    <Fact>
    Public Sub SkippedAndRepaintOnlyChangesAreNotRecorded()
        Dim doc As New GoDocument()
        Dim r As New GoRectangle()
        doc.Add(r)
        StartUndo(doc)
        ' With SkipsUndoManager set, even a real move inside a transaction leaves nothing to undo.
        r.SkipsUndoManager = True
        Edit(doc, Sub() r.Position = New PointF(50, 50))
        Assert.False(doc.CanUndo())
        r.SkipsUndoManager = False
        ' A RepaintAll change carries no old or new values, and the test expects it to leave
        ' nothing to undo either.
        Edit(doc, Sub() r.Changed(GoObject.RepaintAll, 0, Nothing, GoObject.NullRect, 0, Nothing, GoObject.NullRect))
        Assert.False(doc.CanUndo())
    End Sub

    <Fact>
    Public Sub EqualPensShareOneInfo()
        ' Pens with the same colour and width are expected to give the same info instance, while a
        ' different width gives a new one. A Nothing pen gives Nothing.
        Dim a As GoShape.GoPenInfo = GoShape.GetPenInfo(New Pen(Color.Blue, 3))
        Dim b As GoShape.GoPenInfo = GoShape.GetPenInfo(New Pen(Color.Blue, 3))
        Dim c As GoShape.GoPenInfo = GoShape.GetPenInfo(New Pen(Color.Blue, 4))
        Assert.Same(a, b)
        Assert.NotSame(a, c)
        Assert.Null(GoShape.GetPenInfo(Nothing))
        Dim hb As New HatchBrush(HatchStyle.Cross, Color.Red, Color.White)
        ' Turning the brush info back into a brush must keep the hatch style.
        Dim back As HatchBrush = CType(GoShape.GetBrushInfo(hb).GetBrush(), HatchBrush)
        Assert.Equal(HatchStyle.Cross, back.HatchStyle)
        Assert.Same(GoShape.GetBrushInfo(New SolidBrush(Color.Red)), GoShape.GetBrushInfo(New SolidBrush(Color.Red)))
    End Sub

    <Fact>
    Public Sub GroupBoundsFollowTheChildrenAndMoveThem()
        Dim g As New GoGroup()
        Dim a As New GoRectangle() With {.Bounds = New RectangleF(0, 0, 10, 10)}
        Dim b As New GoRectangle() With {.Bounds = New RectangleF(30, 20, 10, 10)}
        g.Add(a)
        g.Add(b)
        ' The group's bounds are the union of its children: (0,0) to (40,30).
        Assert.Equal(New RectangleF(0, 0, 40, 30), g.Bounds)
        b.Position = New PointF(50, 20)
        Assert.Equal(New RectangleF(0, 0, 60, 30), g.Bounds)
        ' Moving the group shifts every child by the same offset. b goes from (50,20) to
        ' (150,120).
        g.Position = New PointF(100, 100)
        Assert.Equal(New PointF(100, 100), a.Position)
        Assert.Equal(New PointF(150, 120), b.Position)
        ' A new size rescales the children.
        g.Size = New SizeF(120, 60)
        Assert.Equal(New RectangleF(100, 100, 20, 20), a.Bounds)
    End Sub

    <Fact>
    Public Sub PickingFindsTheTopmostVisibleObject()
        Dim doc As New GoDocument()
        Dim back As New GoRectangle() With {.Bounds = New RectangleF(0, 0, 100, 100)}
        Dim front As New GoEllipse() With {.Bounds = New RectangleF(40, 40, 40, 40)}
        doc.Add(back)
        doc.Add(front)
        Dim node As GoNode = GoWebJobsTests.MakeNode(doc, "N", 200, 0)
        Dim view As New GoView(doc)
        ' The ellipse was added after the rectangle, so it lies on top and wins at (60,60).
        Assert.Same(front, view.PickObject(True, False, New PointF(60, 60), False))
        ' The ellipse's bounding corner is outside the ellipse itself.
        Assert.Same(back, view.PickObject(True, False, New PointF(42, 42), False))
        front.Visible = False
        Assert.Same(back, view.PickObject(True, False, New PointF(60, 60), False))
        ' Selectable picking gives the node, plain picking the part under the point.
        Assert.Same(node, view.PickObject(True, False, New PointF(205, 5), True))
        Assert.IsType(Of GoPort)(view.PickObject(True, False, New PointF(205, 5), False))
        ' (150,150) misses every object, so the pick gives Nothing.
        Assert.Null(view.PickObject(True, False, New PointF(150, 150), False))
    End Sub

    <Fact>
    Public Sub StrokeGeometry()
        Dim hit As PointF
        ' (4,5) projects onto the segment at (4,0), which lies within it, so the result is True.
        ' (-4,5) projects before the start, so the result is False and hit is clamped to (0,0).
        Assert.True(GoStroke.NearestPointOnLine(New PointF(0, 0), New PointF(10, 0), New PointF(4, 5), hit))
        Assert.Equal(New PointF(4, 0), hit)
        Assert.False(GoStroke.NearestPointOnLine(New PointF(0, 0), New PointF(10, 0), New PointF(-4, 5), hit))
        Assert.Equal(New PointF(0, 0), hit)
        ' The two diagonals of the 10x10 square cross at (5,5). The short segment (0,0)-(1,1)
        ' never reaches the other diagonal.
        Assert.True(GoStroke.NearestIntersectionOnLine(New PointF(0, 0), New PointF(10, 10), New PointF(0, 10), New PointF(10, 0), hit))
        Assert.Equal(New PointF(5, 5), hit)
        Assert.False(GoStroke.NearestIntersectionOnLine(New PointF(0, 0), New PointF(1, 1), New PointF(0, 10), New PointF(10, 0), hit))
        ' Angles run from 0 to 360 from the +X axis. With y pointing down, 90 is straight down and
        ' 270 straight up.
        Assert.Equal(0.0F, GoStroke.GetAngle(5, 0))
        Assert.Equal(90.0F, GoStroke.GetAngle(0, 5))
        Assert.Equal(180.0F, GoStroke.GetAngle(-5, 0))
        Assert.Equal(270.0F, GoStroke.GetAngle(0, -5))
        ' The line from (40,5) towards the centre (10,5) first meets the 20x10 ellipse at its
        ' right edge, x = 20.
        Assert.True(GoEllipse.NearestIntersectionOnEllipse(New RectangleF(0, 0, 20, 10), New PointF(40, 5), New PointF(10, 5), hit))
        Assert.Equal(20.0F, hit.X, 3)

        Dim s As New GoStroke()
        s.AddPoint(New PointF(0, 0))
        s.AddPoint(New PointF(100, 0))
        s.AddPoint(New PointF(100, 50))
        Assert.Equal(New RectangleF(0, 0, 100, 50), s.Bounds)
        ' ContainsPoint accepts points near a segment: (50,2) lies 2 units off the first segment
        ' and (98,25) 2 units off the second. (50,25) is inside the bounds but far from both
        ' segments, so it is rejected.
        Assert.True(s.ContainsPoint(New PointF(50, 2)))
        Assert.True(s.ContainsPoint(New PointF(98, 25)))
        Assert.False(s.ContainsPoint(New PointF(50, 25)))
        ' Setting Position moves every point by the offset (10,10), so (100,50) becomes (110,60).
        s.Position = New PointF(10, 10)
        Assert.Equal(New PointF(110, 60), s.GetPoint(2))
        ' The array is sized from the arrowhead point count for the "to" end.
        Dim poly(s.GetArrowheadPointsCount(True) - 1) As PointF
        s.CalculateArrowhead(s.ToArrowAnchorPoint, s.ToArrowEndPoint, True, poly)
        ' The last segment runs straight down to (110,60). The tip sits there, the point at index
        ' 2 lies back up the stroke, and points 1 and 3 are mirror images across x = 110 at the
        ' same y.
        Assert.Equal(New PointF(110, 60), poly(0))
        Assert.True(poly(2).Y < 60)
        Assert.Equal(poly(1).Y, poly(3).Y, 3)
        Assert.Equal(110 - poly(1).X, poly(3).X - 110, 3)
    End Sub

    <Fact>
    Public Sub CopiesKeepTheirLinksToCopiedPortsOnly()
        Dim doc As New GoDocument()
        Dim a As GoNode = GoWebJobsTests.MakeNode(doc, "A", 0, 0)
        Dim b As GoNode = GoWebJobsTests.MakeNode(doc, "B", 100, 0)
        Dim l As GoLink = GoWebJobsTests.Connect(doc, a, b)
        Dim coll As New GoCollection()
        coll.Add(a)
        coll.Add(b)
        coll.Add(l)
        ' The offset (0,200) shifts the copies below the originals. The returned dictionary maps
        ' each original to its copy.
        Dim env As GoCopyDictionary = doc.CopyFromCollection(coll, True, False, New SizeF(0, 200), Nothing)
        Dim a2 As GoNode = CType(env(a), GoNode)
        Dim l2 As GoLink = CType(env(l), GoLink)
        Assert.Equal(New PointF(0, 200), a2.Position)
        Assert.Same(doc, a2.Document)
        Assert.Same(a2, l2.FromNode)
        Assert.Same(env(b), l2.ToNode)
        ' The copied link joins the copied ports only. The original port of a still has just its
        ' one link.
        Assert.Equal(1, PortLinks(GoWebJobsTests.PortOf(a)))
        ' A link copied without its nodes is left unconnected.
        Dim only As New GoCollection()
        only.Add(l)
        ' When the link is copied without its nodes, it has no copied ports to join, so it stays
        ' unconnected and the original port of a is left unchanged.
        Dim l3 As GoLink = CType(doc.CopyFromCollection(only, True, False, New SizeF(), Nothing)(l), GoLink)
        Assert.Null(l3.FromPort)
        Assert.Equal(1, PortLinks(GoWebJobsTests.PortOf(a)))
    End Sub

    Private Shared Function PortLinks(ByVal p As GoPort) As Integer
        Return p.LinksCount
    End Function

    <Fact>
    Public Sub EnumeratingAChangedCollectionFails()
        Dim coll As New GoCollection()
        coll.Add(New GoRectangle())
        coll.Add(New GoRectangle())
        ' Adding to the collection during For Each invalidates the enumerator, and the next step
        ' is expected to throw.
        Assert.Throws(Of InvalidOperationException)(Sub()
                                                        For Each o As GoObject In coll
                                                            coll.Add(New GoRectangle())
                                                        Next
                                                    End Sub)
        Dim seen As New List(Of GoObject)
        ' Backwards enumerates from the end, so the first item seen is Last.
        For Each o As GoObject In coll.Backwards
            seen.Add(o)
        Next
        Assert.Same(coll.Last, seen(0))
    End Sub

    <Fact>
    Public Sub DeleteSelectionRemovesAndUndoRestores()
        Dim doc As New GoDocument()
        Dim a As GoNode = GoWebJobsTests.MakeNode(doc, "A", 0, 0)
        Dim b As GoNode = GoWebJobsTests.MakeNode(doc, "B", 100, 0)
        StartUndo(doc)
        Dim view As New GoView(doc)
        view.Selection.Add(a)
        ' Selecting a puts its selection handles in the view's default layer. Deleting the
        ' selection must clear them along with the node.
        Assert.True(view.Layers.Default.Count > 0) ' the selection handles
        view.DeleteSelection(Nothing)
        Assert.Null(a.Document)
        Assert.True(view.Selection.IsEmpty)
        Assert.Equal(0, view.Layers.Default.Count)
        doc.UndoManager.Undo()
        Assert.Same(doc, a.Document)
        Assert.Same(doc, b.Document)
    End Sub

    <Fact>
    Public Sub RemovingALinkedNodeTakesItsLinksAlong()
        Dim doc As New GoDocument()
        Dim plan As GoNode = GoWebJobsTests.MakeNode(doc, "Plan", 0, 0)
        Dim build As GoNode = GoWebJobsTests.MakeNode(doc, "Build", 100, 0)
        Dim test As GoNode = GoWebJobsTests.MakeNode(doc, "Test", 200, 0)
        GoWebJobsTests.Connect(doc, plan, build)
        Dim l As GoLink = GoWebJobsTests.Connect(doc, build, test)
        StartUndo(doc)
        ' Removing test also removes the link that ends at it. That leaves five objects less two:
        ' plan, build and the plan-to-build link.
        Edit(doc, Sub() doc.Remove(test))
        Assert.Equal(3, doc.Count)
        Assert.Null(l.Document)
        Assert.Equal(1, PortLinks(GoWebJobsTests.PortOf(build)))
        doc.UndoManager.Undo()
        ' Undo restores both the node and its link, so build's port has two links again.
        Assert.Equal(5, doc.Count)
        Assert.Same(test, l.ToNode)
        Assert.Equal(2, PortLinks(GoWebJobsTests.PortOf(build)))
        doc.UndoManager.Redo()
        Assert.Equal(3, doc.Count)
        Assert.Equal(1, PortLinks(GoWebJobsTests.PortOf(build)))
    End Sub

    <Fact>
    Public Sub SvgGeneratorsChainToTheBaseTypes()
        Dim doc As New GoDocument()
        Dim r As New TippedRectangle()
        r.Bounds = New RectangleF(0, 0, 20, 20)
        r.Brush = New HatchBrush(HatchStyle.Cross, Color.Red, Color.White)
        doc.Add(r)
        Dim view As New GoView(doc)
        view.Selection.Add(r)
        Dim sb As New System.Text.StringBuilder()
        Using xw As XmlWriter = XmlWriter.Create(sb)
            Dim w As New GoSvgWriter(xw, view)
            w.Generate()
        End Using
        Dim x As New XmlDocument()
        x.LoadXml(sb.ToString())
        Dim ns As New XmlNamespaceManager(x.NameTable)
        ns.AddNamespace("s", "http://www.w3.org/2000/svg")
        ' GoObject's generator wraps the shape in a g with the selection id and the tooltip title.
        Dim g As XmlElement = CType(x.SelectSingleNode("//s:g[s:title]", ns), XmlElement)
        Assert.NotNull(g)
        ' The generated id starts with "I". The title text comes from the overridden GetToolTip.
        Assert.StartsWith("I", g.GetAttribute("id"))
        Assert.Equal("tip", g.SelectSingleNode("s:title", ns).InnerText)
        ' The hatch brush is defined once and referenced by the fill.
        Dim fill As String = CType(g.SelectSingleNode("s:path", ns), XmlElement).GetAttribute("fill")
        Assert.StartsWith("url(#", fill)
        ' Substring(5, Length - 6) strips the leading "url(#" and the closing ")" to get the id of
        ' the definition.
        Assert.NotNull(x.SelectSingleNode("//s:defs/*[@id='" & fill.Substring(5, fill.Length - 6) & "']", ns))
        ' The selection handles in the view's layer are not written.
        Assert.Equal(1, x.SelectNodes("//s:path", ns).Count - x.SelectNodes("//s:defs//s:path", ns).Count)
    End Sub

    <Fact>
    Public Sub PostBackEventsSelectClickAndScroll()
        Dim doc As New GoDocument()
        Dim a As GoNode = GoWebJobsTests.MakeNode(doc, "A", 0, 0)
        Dim b As GoNode = GoWebJobsTests.MakeNode(doc, "B", 100, 100)
        doc.Size = New SizeF(2000, 2000)
        Dim view As New GoView(doc)
        view.Width = System.Web.UI.WebControls.Unit.Pixel(300)
        view.Height = System.Web.UI.WebControls.Unit.Pixel(200)
        Dim clicked As GoObject = Nothing
        AddHandler view.ObjectSingleClicked, Sub(s, e) clicked = e.GoObject
        ' View points are offset by the 10-pixel scroll margin.
        view.RaisePostBackEvent("e=click&x=20&y=20")
        Assert.Same(a, view.Selection.Primary)
        Assert.IsType(Of GoPort)(clicked)
        ' A drag over the background selects what lies in the dragged box.
        view.RaisePostBackEvent("e=down&x=80&y=80")
        view.RaisePostBackEvent("e=move&x=250&y=180")
        view.RaisePostBackEvent("e=up&x=250&y=180")
        Assert.Equal(1, view.Selection.Count)
        Assert.Same(b, view.Selection.Primary)
        ' A click in the right margin scrolls right.
        view.RaisePostBackEvent("e=click&x=295&y=100")
        Assert.True(view.DocPosition.X > 0)
    End Sub

    Private Class TippedRectangle
        Inherits GoRectangle

        ''' <summary>
        ''' A fixed tooltip gives the SVG test a known title text to look for.
        ''' </summary>
        Public Overrides Function GetToolTip(ByVal view As GoView) As String
            Return "tip"
        End Function
    End Class

End Class

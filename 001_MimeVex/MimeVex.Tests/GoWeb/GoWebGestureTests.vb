Imports System.Drawing
Imports MimeVex.GoWeb
Imports MimeVex.GoWeb.Instruments
Imports System.Linq

''' <summary>
''' The mouse gestures as the browser script sends them (a "click" from sx,sy to x,y), run
''' through GoView.RaisePostBackEvent; view points are offset by the 10-pixel scroll margin.
''' </summary>
Public Class GoWebGestureTests

    ''' <summary>A node with a small port at its right edge, so a drag on its body moves it.</summary>
    Public Shared Function MakeNode(ByVal doc As GoDocument, ByVal x As Single, ByVal y As Single) As GoNode
        Dim n As New GoNode()
        Dim r As New GoRectangle()
        r.Bounds = New RectangleF(x, y, 60, 30)
        n.Add(r)
        Dim p As New GoPort()
        p.Bounds = New RectangleF(x + 52, y + 11, 8, 8)
        n.Add(p)
        doc.Add(n)
        Return n
    End Function

    Public Shared Function MakeView(ByVal doc As GoDocument) As GoView
        Dim view As New GoView(doc)
        view.Width = System.Web.UI.WebControls.Unit.Pixel(400)
        view.Height = System.Web.UI.WebControls.Unit.Pixel(300)
        Return view
    End Function

    <Fact>
    Public Sub DraggingMovesOrCopiesTheSelectionAsOneUndoStep()
        Dim doc As New GoDocument()
        Dim a As GoNode = MakeNode(doc, 20, 20)
        ' set after building: changes outside a transaction join the next one
        doc.UndoManager = New GoUndoManager()
        Dim view As GoView = MakeView(doc)
        Dim moved As Integer, copied As Integer
        AddHandler view.SelectionMoved, Sub(s, e) moved += 1
        AddHandler view.SelectionCopied, Sub(s, e) copied += 1
        view.RaisePostBackEvent("e=click&sx=40&sy=40&x=140&y=90")
        Assert.Equal(New PointF(120, 70), a.Position)
        Assert.Same(a, view.Selection.Primary)
        Assert.Equal(1, moved)
        Assert.Same(view.DefaultTool, view.Tool)
        doc.UndoManager.Undo()
        Assert.Equal(New PointF(20, 20), a.Position)

        ' With Control (m=2) the drag copies; the original stays.
        view.RaisePostBackEvent("e=click&sx=40&sy=40&x=40&y=140&m=2")
        Assert.Equal(1, copied)
        Assert.Equal(New PointF(20, 20), a.Position)
        Dim copy As GoObject = view.Selection.Primary
        Assert.NotSame(a, copy)
        Assert.Equal(New PointF(20, 120), copy.Position)

        ' Separate down/move/up requests (NoPost) make the same gesture; cancel puts it back.
        view.DragsRealtime = True
        view.RaisePostBackEvent("e=down&x=40&y=40")
        view.RaisePostBackEvent("e=move&x=60&y=40")
        Assert.Equal(New PointF(40, 20), a.Position)
        view.RaisePostBackEvent("e=cancel")
        Assert.Equal(New PointF(20, 20), a.Position)
        Assert.Same(view.DefaultTool, view.Tool)
    End Sub

    <Fact>
    Public Sub DraggingAHandleResizesTheObject()
        Dim doc As New GoDocument()
        Dim r As New GoRectangle()
        r.Bounds = New RectangleF(20, 20, 60, 40)
        doc.Add(r)
        Dim view As GoView = MakeView(doc)
        Dim resized As GoObject = Nothing
        AddHandler view.ObjectResized, Sub(s, e) resized = e.GoObject
        view.RaisePostBackEvent("e=click&x=50&y=50")
        Assert.Same(r, view.Selection.Primary)
        ' The bottom-right handle sits on the corner (80,60) = view (90,70).
        view.RaisePostBackEvent("e=click&sx=90&sy=70&x=130&y=100")
        Assert.Equal(New RectangleF(20, 20, 100, 70), r.Bounds)
        Assert.Same(r, resized)
        ' A view that does not allow resizing drags the object instead.
        view.AllowResize = False
        view.RaisePostBackEvent("e=click&sx=129&sy=99&x=139&y=99")
        Assert.Equal(New RectangleF(30, 20, 100, 70), r.Bounds)
    End Sub

    <Fact>
    Public Sub DraggingFromAPortDrawsALink()
        Dim doc As New GoDocument()
        Dim a As GoNode = MakeNode(doc, 20, 20)
        Dim b As GoNode = MakeNode(doc, 200, 150)
        Dim view As GoView = MakeView(doc)
        Dim created As GoObject = Nothing
        AddHandler view.LinkCreated, Sub(s, e) created = e.GoObject
        ' From a's port (76,35) to the body of b: the link goes to b's port.
        view.RaisePostBackEvent("e=click&sx=86&sy=45&x=230&y=175")
        Dim lnk As IGoLink = TryCast(created, IGoLink)
        Assert.NotNull(lnk)
        Assert.Same(GoWebJobsTests.PortOf(a), lnk.FromPort)
        Assert.Same(GoWebJobsTests.PortOf(b), lnk.ToPort)
        Assert.Same(doc.LinksLayer, created.Layer)
        Assert.Same(created, view.Selection.Primary)
        ' Dragging the selected link's end from b's port onto c relinks it.
        Dim c As GoNode = MakeNode(doc, 300, 20)
        Dim relinked As GoObject = Nothing
        AddHandler view.LinkRelinked, Sub(s, e) relinked = e.GoObject
        Dim tip As PointF = CType(created, GoStroke).GetPoint(CType(created, GoStroke).PointsCount - 1)
        view.RaisePostBackEvent(String.Format("e=click&sx={0}&sy={1}&x=330&y=45", CInt(tip.X) + 10, CInt(tip.Y) + 10))
        Assert.Same(created, relinked)
        Assert.Same(GoWebJobsTests.PortOf(c), lnk.ToPort)
        Assert.Same(GoWebJobsTests.PortOf(a), lnk.FromPort)
        Assert.Equal(0, GoWebJobsTests.PortOf(b).LinksCount)
        ' Released over the background, no link is made; nor without AllowLink.
        created = Nothing
        view.RaisePostBackEvent("e=click&sx=86&sy=45&x=300&y=60")
        view.AllowLink = False
        view.RaisePostBackEvent("e=click&sx=86&sy=45&x=230&y=175")
        Assert.Null(created)
        Assert.Equal(1, doc.Cast(Of Object)().Count(Function(o) TypeOf o Is IGoLink))
    End Sub

    <Fact>
    Public Sub DraggingAGaugeIndicatorSetsItsValue()
        Dim doc As New GoDocument()
        Dim m As New Meter()
        Dim linear As New GraduatedScaleLinear()
        linear.StartPoint = New PointF(20, 40)
        linear.EndPoint = New PointF(220, 40)
        Dim bar As New IndicatorBar()
        m.Indicator = bar
        m.Scale = linear
        m.Minimum = 0
        m.Maximum = 100
        m.Value = 20
        bar.ActionEnabled = True
        doc.Add(m)
        doc.UndoManager = New GoUndoManager()
        Dim view As GoView = MakeView(doc)
        Dim press As PointF = linear.GetPointForValue(10)
        Dim target As PointF = linear.GetPointForValue(70)
        Dim drag As String = String.Format("e=click&sx={0}&sy={1}&x={2}&y={3}", CInt(press.X) + 10, CInt(press.Y) + 10, CInt(target.X) + 10, CInt(target.Y) + 10)
        view.RaisePostBackEvent(drag)
        Assert.InRange(m.Value, 69.0, 71.0)
        Assert.False(bar.ActionActivated)
        doc.UndoManager.Undo()
        Assert.Equal(20.0, m.Value)
        ' Cancelled in the middle of a drag, the value goes back.
        view.RaisePostBackEvent(String.Format("e=down&x={0}&y={1}", CInt(press.X) + 10, CInt(press.Y) + 10))
        view.RaisePostBackEvent(String.Format("e=move&x={0}&y={1}", CInt(target.X) + 10, CInt(target.Y) + 10))
        Assert.InRange(m.Value, 69.0, 71.0)
        view.RaisePostBackEvent("e=cancel")
        Assert.Equal(20.0, m.Value)
        ' Not action-enabled (nor movable): the drag leaves the value.
        bar.ActionEnabled = False
        m.Movable = False
        view.RaisePostBackEvent(drag)
        Assert.Equal(20.0, m.Value)
    End Sub

    <Fact>
    Public Sub TheSessionCopyKeepsTheDiagramAndListensToItsDocument()
        Dim doc As New GoDocument()
        Dim a As GoNode = MakeNode(doc, 20, 20)
        Dim view As GoView = MakeView(doc)
        view.RaisePostBackEvent("e=click&x=40&y=40")
        view.SessionViewID = "v1"
        Dim copy As GoView = view.MakeSessionCopy()
        Assert.NotSame(doc, copy.Document)
        Assert.Equal(1, copy.Document.Count)
        Assert.Equal(1, copy.Selection.Count)
        Assert.Same(copy.Document.First, copy.Selection.Primary)
        Assert.Equal("v1", copy.MakeSessionViewID())
        Dim changes As Integer
        AddHandler copy.DocumentChanged, Sub(s, e) changes += 1
        ' The copy's gestures work on its own document and tools.
        copy.RaisePostBackEvent("e=click&sx=40&sy=40&x=60&y=40")
        Assert.True(changes > 0)
        Assert.Equal(New PointF(40, 20), copy.Document.First.Position)
        Assert.Equal(New PointF(20, 20), a.Position)
        ' Disposing the page's view leaves the copy whole.
        view.Dispose()
        Assert.Equal(1, copy.Document.Count)
    End Sub

End Class

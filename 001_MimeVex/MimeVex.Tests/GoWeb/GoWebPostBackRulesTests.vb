Imports System.Drawing
Imports MimeVex.GoWeb

''' <summary>The rules the web jobs rest on: event-argument parsing and session view IDs.</summary>
Public Class GoWebPostBackRulesTests

    ''' <summary>
    ''' Records what the view hands its data renderer, so the test can check that the query string
    ''' was parsed and dispatched.
    ''' </summary>
    Private Class RecordingRenderer
        Inherits GoViewDataRenderer

        Public Requests As New List(Of String)()
        Public Pings As Integer

        Public Sub New(ByVal view As GoView)
            MyBase.New(view)
        End Sub

        ''' <summary>
        ''' Keeps the raw event argument string together with the decoded q parameter. This shows
        ''' the renderer gets the text undecoded and the parameters decoded.
        ''' </summary>
        Public Overrides Sub HandleClientRequest(ByVal evtargs As String, ByVal parameters As Hashtable)
            Requests.Add(evtargs & " q=" & CStr(parameters("q")))
        End Sub

        ''' <summary>
        ''' Private and never called here directly. The test expects the named event
        ''' "RecordingRenderer.Ping" to reach it by name.
        ''' </summary>
        Private Sub Ping(ByVal sender As Object, ByVal e As EventArgs)
            Pings += 1
        End Sub
    End Class

    Private Class RecordingView
        Inherits GoView

        ''' <summary>
        ''' Overriding this factory makes view.DataRenderer a RecordingRenderer, which the cast
        ''' below relies on.
        ''' </summary>
        Public Overrides Function CreateDataRenderer() As GoViewDataRenderer
            Return New RecordingRenderer(Me)
        End Function
    End Class

    <Fact>
    Public Sub TheHandlersQueryStringIsDecodedAndDispatched()
        Dim view As New RecordingView()
        GoWebGestureTests.MakeNode(view.Document, 20, 20)
        ' The large document size leaves room for the wheel to scroll.
        view.Document.Size = New SizeF(2000, 2000)
        view.Width = System.Web.UI.WebControls.Unit.Pixel(400)
        view.Height = System.Web.UI.WebControls.Unit.Pixel(300)
        Dim rec As RecordingRenderer = CType(view.DataRenderer, RecordingRenderer)
        Dim updates As Integer
        AddHandler view.Updated, Sub(s, e) updates += 1

        ' The image handler passes its whole query string: its own keys are ignored.
        view.RaisePostBackEvent("GoView=abc&go=1&e=click&x=40&y=40&m=6")
        ' m=6 combines the Control bit, 2, with 4, which the assertions read as Alt. Shift stays
        ' clear. The point (40,40), less the 10-pixel margin, gives the document point (30,30).
        Assert.True(view.FirstInput.Control AndAlso view.FirstInput.Alt AndAlso Not view.FirstInput.Shift)
        Assert.Equal(System.Windows.Forms.MouseButtons.Left, view.FirstInput.Buttons)
        Assert.Equal(New PointF(30, 30), view.FirstInput.DocPoint)
        Assert.Equal(1, view.Selection.Count)
        ' Wheel: down two notches scrolls two small changes; with Control it zooms.
        view.RaisePostBackEvent("e=wheel&x=100&y=100&d=-240")
        ' Two notches of 120 each move Y to 32, so each small change here is 16 document units.
        Assert.Equal(New PointF(0, 32), view.DocPosition)
        view.RaisePostBackEvent("e=wheel&x=100&y=100&d=120&m=2")
        Assert.True(view.DocScale > 1.0F)
        ' A named event, URL-encoded, reaches the renderer's method; other kinds its handler.
        view.RaisePostBackEvent("e=evt&n=RecordingRenderer%2EPing&x=5&y=5")
        Assert.Equal(1, rec.Pings)
        view.RaisePostBackEvent("e=custom&q=a%20b")
        ' %2E decodes to the dot in the method name above, and %20 to the space in q.
        Assert.Equal(New String() {"e=custom&q=a%20b q=a b"}, rec.Requests.ToArray())
        ' Five requests were raised and five updates are expected, one per request.
        Assert.Equal(5, updates)
    End Sub

    <Fact>
    Public Sub ASessionViewIdIsStableAndAnExplicitOneWins()
        Dim view As New GoView()
        Dim id As String = view.MakeSessionViewID()
        ' An ID made up is 32 lowercase hex characters and is kept, so a second call returns the
        ' same value.
        Assert.Matches("^[0-9a-f]{32}$", id)
        Assert.Equal(id, view.MakeSessionViewID())
        view.SessionViewID = "mine"
        Assert.Equal("mine", view.MakeSessionViewID())
    End Sub

End Class

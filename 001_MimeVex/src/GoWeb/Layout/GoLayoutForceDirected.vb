Option Explicit On 
Option Strict On 
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.ComponentModel
Imports ICSharpCode.SharpZipLib.Zip.Compression

Namespace GoWeb.Layout
''' <summary>
''' Force-directed layout: each iteration sums charge repulsion between every pair of nodes, spring
''' forces along links and optional field forces, then moves each unfixed node by at most 50 units
''' per axis.
''' </summary>
<Serializable()> _
Public Class GoLayoutForceDirected
    Inherits GoLayout

#Region "Constructors"

    ''' <summary>
    ''' Constructs a GoLayoutForceDirected layout and validates its license.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' The license returned by validation is disposed at once; only the validation check is
        ' kept.
        Dim lic As License = LicenseManager.Validate(GetType(GoLayoutForceDirected), Me)
        If lic IsNot Nothing Then
            lic.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Constructs a GoLayoutForceDirected layout as
    ''' a shallow copy of another instance.
    ''' </summary>
    ''' <param name="layout"></param>
    ''' <remarks>
    ''' The <see cref="Document" />, <see cref="MaxIterations" /> and
    ''' <see cref="RandomNumberGenerator" /> are copied from <paramref name="layout" />
    ''' into the new instance; the <see cref="Network" /> is not.
    ''' </remarks>
    Public Sub New(ByVal layout As GoLayoutForceDirected)
        MyBase.New()
        If layout IsNot Nothing Then
            Me.Document = layout.Document
            Me.Network = Nothing
            Me.MaxIterations = layout.MaxIterations
            ' Random is a reference type, so both layouts share one generator and draw from the
            ' same sequence.
            Me.RandomNumberGenerator = layout.RandomNumberGenerator
        End If
    End Sub

#End Region

    ' Creates a new network based on this layout's settings 
    ' that is not associated with any nodes or links.
    ''' <summary>
    ''' Creates and returns an empty network that
    ''' can be filled with nodes and links and used to perform
    ''' the layout of those nodes and links.
    ''' </summary>
    ''' <returns>a new empty <see cref="GoLayoutForceDirectedNetwork" /></returns>
    ''' <remarks>
    ''' The default implementation simply:
    ''' <pre>    Return new GoLayoutForceDirectedNetwork()</pre>
    ''' but you can override this method if you have defined your
    ''' own subclass of <see cref="GoLayoutForceDirectedNetwork" />.
    ''' </remarks>
    Public Overridable Function CreateNetwork() As GoLayoutForceDirectedNetwork
        Return New GoLayoutForceDirectedNetwork()
    End Function

    ' virtual methods you might want to override to implement your own physics settings

    ''' <summary>
    ''' Returns the electrical charge for the specified node; this value
    ''' can be positive or negative.
    ''' The force between two nodes is proportional to the product
    ''' of their charges divided by the square of the distance between the nodes.
    ''' </summary>
    ''' <param name="node"></param>
    Protected Overridable Function ElectricalCharge(ByVal node As GoLayoutForceDirectedNode) As Single
        ' Every node gets the same positive charge by default. The pair force's negative sign
        ' makes like charges push apart.
        Return 150.0F
    End Function

    ' Forces
    ''' <summary>
    ''' Returns the electric field at the given point in the X direction.
    ''' </summary>
    ''' <param name="xy"></param>
    Protected Overridable Function ElectricalFieldX(ByVal xy As PointF) As Single
        Return 0.0F
    End Function

    ''' <summary>
    ''' Returns the electric field at the given point in the Y direction.
    ''' </summary>
    ''' <param name="xy"></param>
    Protected Overridable Function ElectricalFieldY(ByVal xy As PointF) As Single
        Return 0.0F
    End Function

    ''' <summary>
    ''' Returns the distance between two <see cref="GoLayoutForceDirectedNode" />s or a
    ''' small number if they overlap.
    ''' </summary>
    ''' <param name="nodeA"></param>
    ''' <param name="nodeB"></param>
    Protected Overridable Function GetNodeDistance( _
        ByVal nodeA As GoLayoutForceDirectedNode, _
        ByVal nodeB As GoLayoutForceDirectedNode) As Single

        ' Measures the gap between the two bounding rectangles, not between centers. Example: A at
        ' (0,0) size 10x10 and B at (13,14) give sqrt(3*3 + 4*4) = 5.
        Dim ax As Single = nodeA.Bounds.X
        Dim ay As Single = nodeA.Bounds.Y
        Dim aw As Single = nodeA.Bounds.Width
        Dim ah As Single = nodeA.Bounds.Height
        Dim bx As Single = nodeB.Bounds.X
        Dim by As Single = nodeB.Bounds.Y
        Dim bw As Single = nodeB.Bounds.Width
        Dim bh As Single = nodeB.Bounds.Height
        If ax + aw < bx Then
            If ay > by + bh Then
                Return CSng(Math.Sqrt(SQR(ax + aw - bx) + SQR(ay - (by + bh))))
            ElseIf ay + ah < by Then
                Return CSng(Math.Sqrt(SQR(ax + aw - bx) + SQR(ay + ah - by)))
            End If
            Return Math.Abs(CSng(ax + aw - bx))
        ElseIf ax > bx + bw Then
            If ay > by + bh Then
                Return CSng(Math.Sqrt(SQR(ax - (bx + bw)) + SQR(ay - (by + bh))))
            ElseIf ay + ah < by Then
                Return CSng(Math.Sqrt(SQR(ax - (bx + bw)) + SQR(ay + ah - by)))
            End If
            Return Math.Abs(CSng(ax - (bx + bw)))
        Else
            If ay > by + bh Then
                Return Math.Abs(CSng(ay - (by + bh)))
            End If
            If ay + ah < by Then
                Return Math.Abs(CSng(ay + ah - by))
            End If
            ' Rectangles that overlap or touch on both axes report 0.1. This is below the 1.0
            ' threshold in UpdatePositions, so the pair gets a random push instead of a divide by
            ' a near-zero distance.
            Return 0.1F
        End If
    End Function

    ''' <summary>
    ''' Returns the gravitational field at the given point in the X direction.
    ''' </summary>
    ''' <param name="xy"></param>
    Protected Overridable Function GravitationalFieldX(ByVal xy As PointF) As Single
        Return 0.0F
    End Function

    ''' <summary>
    ''' Returns the gravitational field at the given point in the Y direction.
    ''' </summary>
    ''' <param name="xy"></param>
    Protected Overridable Function GravitationalFieldY(ByVal xy As PointF) As Single
        Return 0.0F
    End Function

    ''' <summary>
    ''' Returns the gravitational mass for the specified node.
    ''' The force between two nodes is proportional to their mass.
    ''' </summary>
    ''' <param name="node"></param>
    Protected Overridable Function GravitationalMass(ByVal node As GoLayoutForceDirectedNode) As Single
        ' A zero mass makes the gravitational field terms add nothing, even when
        ' GravitationalFieldX/Y are overridden.
        Return 0.0F
    End Function

    ''' <summary>
    ''' Returns true if this node should not be moved.
    ''' </summary>
    ''' <param name="node"></param>
    Protected Overridable Function IsFixed(ByVal node As GoLayoutForceDirectedNode) As Boolean
        ' Fixed nodes still push and pull others; UpdatePositions only skips moving them.
        Return node.IsFixed
    End Function

    ' call Node.CommitPosition for all nodes
    ' call Link.CommitPosition for all links
    ''' <summary>
    ''' Update the positions in the model to match what was computed in
    ''' the network.
    ''' </summary>
    Public Overridable Sub LayoutNodesAndLinks() ' update the positions of nodes and links
        ' This and the RaiseChanged call with the same hint bracket the whole batch of moves for
        ' listeners.
        Me.Document.RaiseChanging(220, 0, Nothing)
        ' Routing is held off while each node commits, so links are not rerouted after every
        ' single move. DoDelayedRouting then reroutes everything once.
        Me.Document.SuspendsRouting = True

        ' Port spots must be set before the links commit and reroute, so the routes use NoSpot.
        Me.SetPortSpotsAll()

        ' move the nodes and links
        For Each node As GoLayoutForceDirectedNode In Me.Network.Nodes
            node.CommitPosition()
        Next node
        For Each link As GoLayoutForceDirectedLink In Me.Network.Links
            link.CommitPosition()
        Next link

        Me.Document.SuspendsRouting = False

        Me.Document.DoDelayedRouting(Me.Network.GetNodesAndLinks(Nothing))
        Me.Document.RaiseChanged(220, 0, Nothing, 0, Nothing, GoObject.NullRect, 0, Nothing, GoObject.NullRect)

        ' if the document is not fixed size, re-compute its size and
        ' set its TopLeft
        If Not Me.Document.FixedSize Then
            Dim doctl As PointF = Me.Document.TopLeft
            Dim docsize As SizeF = Me.Document.Size
            Dim bounds As RectangleF = Me.Document.ComputeBounds()
            ' The document only grows, never shrinks. Example: a document at (0,0) of 100x100 with
            ' content bounds (-20,10,150,50) becomes TopLeft (-20,0) and size 150x100.
            Dim l As Single = System.Math.Min(bounds.X, doctl.X)
            Dim t As Single = System.Math.Min(bounds.Y, doctl.Y)
            Dim r As Single = System.Math.Max(bounds.X + bounds.Width, doctl.X + docsize.Width)
            Dim b As Single = System.Math.Max(bounds.Y + bounds.Height, doctl.Y + docsize.Height)
            Dim w As Single = r - l
            Dim h As Single = b - t
            If l < doctl.X OrElse t < doctl.Y Then
                Me.Document.TopLeft = New PointF(l, t)
            End If
            If w > docsize.Width OrElse h > docsize.Height Then
                Me.Document.Size = New SizeF(w, h)
            End If
        End If ' the document is not fixed size
    End Sub

    ' Starts the layout
    ''' <summary>
    ''' Change the positions of the nodes and links
    ''' in the <see cref="GoLayoutForceDirectedNetwork" />.
    ''' </summary>
    ''' <remarks>
    ''' This method creates the network if needed, sets the charges, masses,
    ''' stiffnesses and lengths, iterates <see cref="UpdatePositions" /> and
    ''' commits the result, raising progress along the way.
    ''' </remarks>
    Public Overrides Sub PerformLayout()
        If Me.Document Is Nothing Then
            Throw New InvalidOperationException("Must set the Document property to non-null")
        End If

        ' create a new Network in which a graph can be laid out
        If Me.Network Is Nothing Then
            ' An existing Network is used as is and is not rebuilt from the Document. Setting
            ' Network to Nothing forces a fresh one.
            Me.Network = Me.CreateNetwork()
            Me.Network.AddNodesAndLinksFromCollection(Me.Document, True)
        End If

        ' tell listeners that we are just beginning to do the work of the layout
        Me.RaiseProgress(0.0F)

        ' change network
        Me.Network.DeleteSelfLinks()

        ' first set the custom per-vertex charge
        ' set the custom per-link stiffness and length
        Dim nodes As GoLayoutForceDirectedNetwork.NodeEnumerator = Me.Network.Nodes
        For Each node As GoLayoutForceDirectedNode In nodes
            ' Charges, masses, stiffnesses and lengths are read once per layout, not once per
            ' iteration.
            node.Charge = Me.ElectricalCharge(node)
            node.Mass = Me.GravitationalMass(node)
        Next node

        Dim links As GoLayoutForceDirectedNetwork.LinkEnumerator = Me.Network.Links
        For Each link As GoLayoutForceDirectedLink In links
            ' If you need something other than a constant stiffness
            ' or spring length, you probably should override the
            ' virtual methods SpringStiffness and SpringLength
            link.Stiffness = Me.SpringStiffness(link)
            link.Length = Me.SpringLength(link)
        Next link

        Me.myIteration = 0
        ' Stops at MaxIterations or as soon as UpdatePositions reports that no node moved more
        ' than Epsilon. myIteration is left at the number of iterations performed.
        While Me.myIteration < Me.myMaxIterations
            Me.myIteration = Me.myIteration + 1
            If Not Me.UpdatePositions() Then
                Exit While
            End If
            ' tell listeners about progress
            Me.RaiseProgress(CSng(Me.myIteration) / Me.myMaxIterations)
        End While

        ' move body positions to native layout model
        Me.LayoutNodesAndLinks()

        ' tell listeners that we are finished doing what we set out to do
        Me.RaiseProgress(1.0F)
    End Sub

    ''' <summary>
    ''' Resets the value of the <see cref="Network" /> property to <c>null</c>.
    ''' </summary>
    Protected Overrides Sub RemoveNetwork()
        Me.Network = Nothing
    End Sub

    ' set port spots of links to NoSpot if source node or destination node has only one port
    Private Sub SetPortSpotsAll()
        If Not Me.SetsPortSpots Then
            Return
        End If

        For Each link As GoLayoutForceDirectedLink In Me.Network.Links
            ' Only GoLink strokes whose port's node is a GoNode with exactly one port are changed.
            Dim goLink As GoLink = TryCast(link.Stroke, GoLink)
            If goLink IsNot Nothing Then

                Dim goPortStart As GoPort = TryCast(goLink.FromPort, GoPort)
                If goPortStart IsNot Nothing AndAlso TypeOf goPortStart.Node Is GoNode Then
                    Dim goNodeStart As GoNode = CType(goPortStart.Node, GoNode)
                    If goNodeStart.Ports.Count = 1 Then
                        goPortStart.FromSpot = GoObject.NoSpot
                    End If
                End If

                Dim goPortEnd As GoPort = TryCast(goLink.ToPort, GoPort)
                If goPortEnd IsNot Nothing AndAlso TypeOf goPortEnd.Node Is GoNode Then
                    Dim goNodeEnd As GoNode = CType(goPortEnd.Node, GoNode)
                    If goNodeEnd.Ports.Count = 1 Then
                        goPortEnd.ToSpot = GoObject.NoSpot
                    End If
                End If

            End If
        Next link
    End Sub

    ''' <summary>
    ''' Calculate the desired length for the spring on the given link.
    ''' </summary>
    ''' <param name="link"></param>
    ''' <remarks>
    ''' By default this returns 50.0.
    ''' </remarks>
    Protected Overridable Function SpringLength(ByVal link As GoLayoutForceDirectedLink) As Single
        Return 50.0F
    End Function

    ''' <summary>
    ''' Calculate the stiffness of the spring on the given link.
    ''' </summary>
    ''' <param name="link"></param>
    ''' <remarks>
    ''' By default this returns 0.05.
    ''' </remarks>
    Protected Overridable Function SpringStiffness(ByVal link As GoLayoutForceDirectedLink) As Single
        Return 0.05F
    End Function

    ' utility to compute x squared
    Private Shared Function SQR(ByVal x As Single) As Single
        Return x * x
    End Function

    ''' <summary>
    ''' Iterates by one step until control should no longer continue.
    ''' Returns false when the iterating should no longer continue.
    ''' </summary>
    ''' <returns>false when the iterating should no longer continue.</returns>
    Protected Overridable Function UpdatePositions() As Boolean
        ' cache fields in local variables
        Dim networkNodes As GoLayoutForceDirectedNetwork.NodeArrayList = Me.Network.NodesArray
        Dim networkNodesCount As Integer = networkNodes.Count

        ' zero out the forces on each vertex
        Dim i As Integer
        For i = 0 To networkNodesCount - 1
            Dim node As GoLayoutForceDirectedNode = networkNodes(i)
            node.ForceX = 0
            node.ForceY = 0
        Next i

        Dim d As Single = 0
        Dim netElectricX As Single = 0
        Dim netElectricY As Single = 0
        Dim index As Integer = 0
        ' add electrical field to forces and gravitational field
        For i = 0 To networkNodesCount - 1
            Dim node As GoLayoutForceDirectedNode = networkNodes(i)
            Dim nodep As PointF = node.Center

            ' add (electrical field + gravitational field) to net force
            netElectricX = node.Charge * Me.ElectricalFieldX(nodep)
            netElectricY = node.Charge * Me.ElectricalFieldY(nodep)
            node.ForceX += netElectricX
            node.ForceY += netElectricY
            netElectricX = node.Mass * Me.GravitationalFieldX(nodep)
            netElectricY = node.Mass * Me.GravitationalFieldY(nodep)
            node.ForceX += netElectricX
            node.ForceY += netElectricY

            ' add repulsive force from every other Node
            For index = i + 1 To networkNodes.Count - 1
                Dim nodeElectric As GoLayoutForceDirectedNode = networkNodes(index)
                Dim nodepElectric As PointF = nodeElectric.Center
                Dim distanceElectric As Single = Me.GetNodeDistance(node, nodeElectric)
                ' Near-overlapping nodes get a random push of 0 to 19 units per axis: the same
                ' amount added to one node and subtracted from the other. Assigning a seeded
                ' RandomNumberGenerator makes runs repeatable.
                If distanceElectric < 1.0F Then
                    If Me.myRandom Is Nothing Then
                        Me.myRandom = New Random()
                    End If
                    netElectricX = Me.myRandom.Next(20)
                    netElectricY = Me.myRandom.Next(20)
                Else
                    ' Example with the default charges 150 and 150 at a gap of 10: d = -22500 /
                    ' 100 = -225.
                    d = -(node.Charge * nodeElectric.Charge) / (distanceElectric * distanceElectric)
                    netElectricX = CSng(d * ((nodepElectric.X - nodep.X) / distanceElectric))
                    netElectricY = CSng(d * ((nodepElectric.Y - nodep.Y) / distanceElectric))
                End If
                node.ForceX += netElectricX
                node.ForceY += netElectricY
                nodeElectric.ForceX -= netElectricX
                nodeElectric.ForceY -= netElectricY
            Next index
        Next i

        ' add spring force for every link
        Dim forwardIterator As GoLayoutForceDirectedNetwork.LinkEnumerator = Me.Network.Links
        For Each edge As GoLayoutForceDirectedLink In forwardIterator
            Dim vnode As GoLayoutForceDirectedNode = edge.FromNode
            Dim vother As GoLayoutForceDirectedNode = edge.ToNode
            Dim vnodep As PointF = vnode.Center
            Dim votherp As PointF = vother.Center
            Dim dist As Single = Me.GetNodeDistance(vnode, vother)

            ' Linked nodes closer than 1 unit also get a random push, as in the repulsion pass.
            If dist < 1.0F Then
                If Me.myRandom Is Nothing Then
                    Me.myRandom = New Random()
                End If
                netElectricX = Me.myRandom.Next(20)
                netElectricY = Me.myRandom.Next(20)
            Else
                ' Positive when stretched, which pulls FromNode toward ToNode. Example with the
                ' defaults: a gap of 70 gives 0.05 * (70 - 50) = 1.
                d = edge.Stiffness * (dist - edge.Length)
                netElectricX = CSng(d * ((votherp.X - vnodep.X) / dist))
                netElectricY = CSng(d * ((votherp.Y - vnodep.Y) / dist))
            End If

            vnode.ForceX += netElectricX
            vnode.ForceY += netElectricY
            vother.ForceX -= netElectricX
            vother.ForceY -= netElectricY
        Next edge

        Dim maxMove As Single = 0
        Dim mx As Integer = networkNodesCount

        For index = 0 To mx - 1
            Dim node As GoLayoutForceDirectedNode = networkNodes(index)
            If Not Me.IsFixed(node) Then
                Dim nodep As PointF = node.Center
                Dim MAX_FORCE As Single = 1
                Do
                    netElectricX = node.ForceX * MAX_FORCE
                    netElectricY = node.ForceY * MAX_FORCE
                    MAX_FORCE *= 1.25F
                Loop While (netElectricX = 0 AndAlso netElectricY = 0 AndAlso MAX_FORCE < 256)

                ' Caps each axis move at 50 units per iteration, so large forces cannot fling
                ' nodes far away.
                netElectricX = Math.Min(Math.Max(netElectricX, -50), 50)
                netElectricY = Math.Min(Math.Max(netElectricY, -50), 50)

                node.Center = New PointF(nodep.X + netElectricX, nodep.Y + netElectricY)
                ' maxMove is a squared distance, so it is compared against Epsilon squared.
                maxMove = Math.Max(maxMove, SQR(netElectricX) + SQR(netElectricY))
            End If
        Next index

        ' With Epsilon 1, iteration continues while some unfixed node moved more than 1 unit. If
        ' every node is fixed, this returns False after the first iteration.
        Return maxMove > SQR(Me.Epsilon)
    End Function ' UpdatePositions

#Region "Properties"

    ''' <summary>
    ''' Gets the current iteration in the process of laying out the graph.
    ''' </summary>
    ''' <value>an integer which is always between 0 and <see cref="MaxIterations" /></value>
    ''' <remarks>
    ''' While the layout is being performed the value is the same as the number
    ''' of the current iteration.  Once the layout has completed, the value is
    ''' the number of iterations performed.
    ''' </remarks>
    <Browsable(False)> _
    Public ReadOnly Property CurrentIteration() As Integer
        Get
            Return Me.myIteration
        End Get
    End Property

    Private myEpsilon As Single = 1.0F

    ''' <summary>
    ''' Gets or sets how much each iteration should move some node in order to continue.
    ''' </summary>
    ''' <value>a positive number, by default <c>1</c></value>
    ''' <remarks>
    ''' This value should be a positive, non-zero number such that
    ''' fewer iterations are performed (taking less time) if you are willing
    ''' to accept the nodes not moving as much before the algorithm decides that
    ''' there isn't much work to be done.
    ''' </remarks>
    <Description("how much each iteration should move some node in order to continue"), DefaultValue(1)> _
    Public Property Epsilon() As Single
        Get
            Return Me.myEpsilon
        End Get
        Set(ByVal value As Single)
            ' Zero and negative values are ignored, and the previous value is kept.
            If value > 0 Then
                Me.myEpsilon = value
            End If
        End Set
    End Property ' Epsilon property

    Private myIteration As Integer

    Private myMaxIterations As Integer = 1000

    ''' <summary>
    ''' Gets or sets the maximum number of iterations that this layout will do when
    ''' <see cref="PerformLayout" /> is called.
    ''' </summary>
    ''' <value>a positive integer, by default 1000</value>
    ''' <remarks>
    ''' Changing this value does not affect a layout that is currently in progress.
    ''' </remarks>
    <Description("the maximum number of iterations to perform"), DefaultValue(1000)> _
    Public Property MaxIterations() As Integer
        Get
            Return Me.myMaxIterations
        End Get
        Set(ByVal value As Integer)
            ' ensure value is at least 1
            Me.myMaxIterations = Math.Max(value, 1)
        End Set
    End Property ' MaxIterations property

    Private myNetwork As GoLayoutForceDirectedNetwork
    ''' <summary>
    ''' Gets or sets the virtual network of nodes and links that is to be laid out.
    ''' </summary>
    ''' <value>
    ''' Normally this value is initially null, but when <see cref="PerformLayout" />
    ''' is called it will create a network, the value of which can be accessed
    ''' from within code that you have overridden in derived classes.
    ''' </value>
    ''' <remarks>
    ''' In general it should not be necessary to set this value; it is used
    ''' internally.
    ''' </remarks>
    <Browsable(False)> _
    Public Overridable Property Network() As GoLayoutForceDirectedNetwork
        Get
            Return Me.myNetwork
        End Get
        Set(ByVal value As GoLayoutForceDirectedNetwork)
            Me.myNetwork = value
        End Set
    End Property ' Network property

    ''' <summary>
    ''' When left as Nothing, a generator is created on first need in UpdatePositions.
    ''' </summary>
    Private myRandom As Random

    <Browsable(False)> _
    Public Property RandomNumberGenerator() As Random
        Get
            Return Me.myRandom
        End Get
        Set(ByVal value As Random)
            Me.myRandom = value
        End Set
    End Property

    Private mySetsPortSpots As Boolean = True

    ''' <summary>
    ''' Gets or sets whether this Layout sets <see cref="GoPort.FromSpot" />
    ''' and <see cref="GoPort.ToSpot" /> to <see cref="GoObject.NoSpot" />
    ''' when the port's node has only one port.
    ''' </summary>
    <Description("whether to set GoPort.FromSpot and GoPort.ToSpot to GoObject.NoSpot"), DefaultValue(True)> _
    Public Overridable Property SetsPortSpots() As Boolean
        Get
            Return Me.mySetsPortSpots
        End Get
        Set(ByVal value As Boolean)
            Me.mySetsPortSpots = value
        End Set
    End Property ' SetsPortSpots property

#End Region

End Class
End Namespace

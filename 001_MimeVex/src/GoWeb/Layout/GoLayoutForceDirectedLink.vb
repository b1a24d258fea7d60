' Represents one spring in a force-directed layout network. It holds two endpoint nodes, a rest
' length, a stiffness and the drawing object it stands for. Each endpoint field serves as both
' node and port, so FromNode/FromPort and ToNode/ToPort read and write the same storage. The
' IGoLink members are implemented privately and forward to the same fields or methods. Removal
' goes through the owning network's DeleteLink, and port-change notices and CommitPosition are
' ignored.
Imports System

Namespace GoWeb.Layout

    ''' <summary>
    ''' A representation of a Link in a Network for the Spring Layout.
    ''' </summary>
    <Serializable()> _
    Public Class GoLayoutForceDirectedLink
        Implements IGoLayoutNetworkLink
        Implements IGoLink
        Implements IGoGraphPart

#Region "Public Methods"
        ''' <summary>
        ''' Do nothing
        ''' </summary>
        Public Overridable Sub CommitPosition() Implements IGoGraphPart.CommitPosition
            ' do nothing
        End Sub

        ''' <summary>
        ''' Compares by reference against ToNode first, then FromNode. If n is not a
        ''' GoLayoutForceDirectedNode, the TryCast yields Nothing, which matches an end that is
        ''' itself Nothing. A self-loop returns its own node, and a node at neither end gives
        ''' Nothing.
        ''' </summary>
        Public Function GetOtherNode(ByVal n As IGoNode) As GoLayoutForceDirectedNode
            Dim node As GoLayoutForceDirectedNode = TryCast(n, GoLayoutForceDirectedNode)
            If ReferenceEquals(Me.ToNode, node) Then
                Return Me.FromNode
            End If
            If ReferenceEquals(Me.FromNode, node) Then
                Return Me.ToNode
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Works the same as GetOtherNode, because a layout node also acts as its own port.
        ''' </summary>
        Public Function GetOtherPort(ByVal p As IGoPort) As GoLayoutForceDirectedNode
            Dim node As GoLayoutForceDirectedNode = TryCast(p, GoLayoutForceDirectedNode)
            If ReferenceEquals(Me.ToNode, node) Then
                Return Me.FromNode
            End If
            If ReferenceEquals(Me.FromNode, node) Then
                Return Me.ToNode
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The IGoLink notification goes to OnPortChangedLink, which does not call this method, so
        ''' an override here only sees direct calls.
        ''' </summary>
        Public Overridable Sub OnPortChanged(ByVal port As IGoPort, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As System.Drawing.RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As System.Drawing.RectangleF)
            ' do nothing
        End Sub

        ''' <summary>
        ''' This just calls GoLayoutForceDirectedNetwork.DeleteLink() on the network to which it belongs.
        ''' </summary>
        Public Sub Unlink() Implements IGoLayoutNetworkLink.Unlink
            ' A link with no network has nothing to be removed from, so Unlink does nothing.
            If (Me.Network IsNot Nothing) Then
                Me.Network.DeleteLink(Me)
            End If
        End Sub

        ''' <summary>
        ''' Swaps the fields directly, so FromPort and ToPort swap as well, while Length, Stiffness
        ''' and GoObject stay as they were. For example, A to B becomes B to A.
        ''' </summary>
        Public Sub ReverseLink()
            Dim t As GoLayoutForceDirectedNode = Me.myFromNode
            Me.myFromNode = Me.myToNode
            Me.myToNode = t
        End Sub
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' This is the shared backing field for FromNode, FromPort and the IGoLink FromNode and
        ''' FromPort, so setting any one of them changes them all.
        ''' </summary>
        Private myFromNode As GoLayoutForceDirectedNode
        Public Property FromNode() As GoLayoutForceDirectedNode
            Get
                Return Me.myFromNode
            End Get
            Set(ByVal Value As GoLayoutForceDirectedNode)
                Me.myFromNode = Value
            End Set
        End Property

        ''' <summary>
        ''' Alias of FromNode.
        ''' </summary>
        Public Property FromPort() As GoLayoutForceDirectedNode
            Get
                Return Me.myFromNode
            End Get
            Set(ByVal Value As GoLayoutForceDirectedNode)
                Me.myFromNode = Value
            End Set
        End Property

        Private myGoObject As GoObject
        ''' <summary>
        ''' GetOrSet the Drawing object that this Layout GoLayoutForceDirectedLink belongs to 
        ''' </summary>
        Public Property GoObject() As GoObject Implements IGoGraphPart.GoObject, IGoLink.GoObject
            Get
                Return Me.myGoObject
            End Get
            Set(ByVal Value As GoObject)
                Me.myGoObject = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the rest length in points and stays 0 until set.
        ''' </summary>
        Private myLength As Single
        ''' <summary>
        ''' Gets or sets the length ("rest length") of the spring in points.
        ''' </summary>
        Public Property Length() As Single
            Get
                Return Me.myLength
            End Get
            Set(ByVal Value As Single)
                Me.myLength = Value
            End Set
        End Property

        Private myNetwork As GoLayoutForceDirectedNetwork
        ''' <summary>
        ''' Get or set the GoLayoutForceDirectedNetwork to which this link belongs.
        ''' </summary>
        Public Property Network() As GoLayoutForceDirectedNetwork
            Get
                Return Me.myNetwork
            End Get
            Set(ByVal value As GoLayoutForceDirectedNetwork)
                Me.myNetwork = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at 0 until set.
        ''' </summary>
        Private myStiffness As Single
        ''' <summary>
        ''' Gets or sets the stiffness of the spring.
        ''' </summary>
        Public Property Stiffness() As Single
            Get
                Return Me.myStiffness
            End Get
            Set(ByVal Value As Single)
                Me.myStiffness = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the GoStroke belonging to this link, or the real link of a GoLabeledLink.
        ''' </summary>
        Public Overridable ReadOnly Property Stroke() As GoStroke Implements IGoLayoutNetworkLink.Stroke
            Get
                ' The GoStroke check runs first, and a labeled link yields its inner RealLink. Any
                ' other object, or none at all, gives Nothing.
                If TypeOf Me.GoObject Is GoStroke Then
                    Return DirectCast(Me.GoObject, GoStroke)
                End If
                If TypeOf Me.GoObject Is GoLabeledLink Then
                    Return DirectCast(Me.GoObject, GoLabeledLink).RealLink
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' This is the shared backing field for ToNode, ToPort and the IGoLink ToNode and ToPort.
        ''' </summary>
        Private myToNode As GoLayoutForceDirectedNode
        Public Property ToNode() As GoLayoutForceDirectedNode
            Get
                Return Me.myToNode
            End Get
            Set(ByVal Value As GoLayoutForceDirectedNode)
                Me.myToNode = Value
            End Set
        End Property

        ''' <summary>
        ''' Alias of ToNode.
        ''' </summary>
        Public Property ToPort() As GoLayoutForceDirectedNode
            Get
                Return Me.myToNode
            End Get
            Set(ByVal Value As GoLayoutForceDirectedNode)
                Me.myToNode = Value
            End Set
        End Property


        ''' <summary>
        ''' This class itself never reads the flags.
        ''' </summary>
        Private myFlags As Integer
        ''' <summary>
        ''' Flags for public use
        ''' </summary>
        ''' <value>The initial value is zero</value>
        Public Property UserFlags() As Integer Implements IGoGraphPart.UserFlags
            Get
                Return Me.myFlags
            End Get
            Set(ByVal Value As Integer)
                Me.myFlags = Value
            End Set
        End Property

        Private myLinkUserData As Object
        ''' <summary>
        ''' A reference to some data object.
        ''' </summary>
        ''' <value>The value is typically null.</value>
        Public Property UserObject() As Object Implements IGoGraphPart.UserObject
            Get
                Return Me.myLinkUserData
            End Get
            Set(ByVal Value As Object)
                Me.myLinkUserData = Value
            End Set
        End Property
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Through IGoLink, the typed result of GetOtherNode is returned as IGoNode.
        ''' </summary>
        Private Function GetOtherNodeLink(ByVal n As IGoNode) As IGoNode Implements IGoLink.GetOtherNode
            Return Me.GetOtherNode(n)
        End Function

        Private Function GetOtherPortLink(ByVal p As IGoPort) As IGoPort Implements IGoLink.GetOtherPort
            Return Me.GetOtherPort(p)
        End Function

        ''' <summary>
        ''' Port-change notices that arrive through IGoLink are dropped without calling the
        ''' overridable OnPortChanged.
        ''' </summary>
        Private Sub OnPortChangedLink(ByVal port As IGoPort, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As System.Drawing.RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As System.Drawing.RectangleF) Implements IGoLink.OnPortChanged
        End Sub

        ''' <summary>
        ''' Behaves the same as the public Unlink.
        ''' </summary>
        Private Sub UnlinkLink() Implements IGoLink.Unlink
            If (Me.Network IsNot Nothing) Then
                Me.Network.DeleteLink(Me)
            End If
        End Sub
#End Region

#Region "Private Properties"
        ''' <summary>
        ''' Read-only through IGoLink, so assign through FromNode or FromPort instead.
        ''' </summary>
        Private ReadOnly Property FromNodeLink() As IGoNode Implements IGoLink.FromNode
            Get
                Return Me.myFromNode
            End Get
        End Property

        Private Property FromPortLink() As IGoPort Implements IGoLink.FromPort
            Get
                Return Me.myFromNode
            End Get
            Set(ByVal Value As IGoPort)
                ' DirectCast throws InvalidCastException for any port that is not a
                ' GoLayoutForceDirectedNode, while Nothing is accepted and clears the end.
                Me.myFromNode = DirectCast(Value, GoLayoutForceDirectedNode)
            End Set
        End Property

        Private ReadOnly Property ToNodeLink() As IGoNode Implements IGoLink.ToNode
            Get
                Return Me.myToNode
            End Get
        End Property

        Private Property ToPortLink() As IGoPort Implements IGoLink.ToPort
            Get
                Return Me.myToNode
            End Get
            Set(ByVal Value As IGoPort)
                ' Follows the same cast rule as FromPortLink.
                Me.myToNode = DirectCast(Value, GoLayoutForceDirectedNode)
            End Set
        End Property

#End Region
    End Class
End Namespace

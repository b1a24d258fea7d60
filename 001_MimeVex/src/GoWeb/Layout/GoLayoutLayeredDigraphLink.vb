' Holds one edge of a layered-digraph layout network between two GoLayoutLayeredDigraphNode
' endpoints, plus per-link layout state. The node and port views of each end read and write the
' same field, so a link's port is always the node object itself. The IGoLink members widen these
' endpoints to IGoNode and IGoPort and send their calls to the public methods. ReverseLink swaps
' the endpoints, and both Unlink entry points remove the link through the owning network. The
' Stroke property finds the drawable stroke behind the linked diagram object.
Option Strict On
Imports MimeVex.GoWeb

Namespace GoWeb.Layout
    <Serializable()> _
    Public Class GoLayoutLayeredDigraphLink
        Implements IGoLayoutNetworkLink, IGoLink, IGoGraphPart

        ''' <summary>
        ''' Backs UserFlags; nothing in this class reads the bits.
        ''' </summary>
        Private myFlags As Integer
        Private myForest As Boolean
        ''' <summary>
        ''' Shared by FromNode, FromPort and both IGoLink from-accessors, so setting any one of them
        ''' changes all of them.
        ''' </summary>
        Private myFromNode As GoLayoutLayeredDigraphNode
        Private myGoObject As GoObject
        Private myLinkUserData As Object
        Private myNetwork As GoLayoutLayeredDigraphNetwork
        Private myPortFromColOffset As Integer
        Private myPortFromPos As Integer
        Private myPortToColOffset As Integer
        Private myPortToPos As Integer
        ''' <summary>
        ''' ReverseLink leaves this flag unchanged, so it does not record swaps made through that
        ''' method.
        ''' </summary>
        Private myRev As Boolean
        ''' <summary>
        ''' Shared by ToNode, ToPort and both IGoLink to-accessors, so setting any one of them
        ''' changes all of them.
        ''' </summary>
        Private myToNode As GoLayoutLayeredDigraphNode
        Private myValid As Boolean

        ''' <summary>
        ''' Empty overridable hook; a link writes nothing back unless a subclass overrides this.
        ''' </summary>
        Public Overridable Sub CommitPosition() Implements IGoLayoutNetworkLink.CommitPosition
        End Sub


        ''' <summary>
        ''' Returns the endpoint opposite n by reference comparison, checking ToNode first. For a
        ''' link A to B, passing B gives A and passing an unrelated C gives Nothing. A self-loop
        ''' returns the same node. If n is not a layered-digraph node, TryCast yields Nothing, which
        ''' matches any endpoint that is still unset.
        ''' </summary>
        Public Function GetOtherNode(ByVal n As IGoNode) As GoLayoutLayeredDigraphNode
            Dim n2 As GoLayoutLayeredDigraphNode = TryCast(n, GoLayoutLayeredDigraphNode)
            If Me.ToNode Is n2 Then Return Me.FromNode
            If Me.FromNode Is n2 Then Return Me.ToNode
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the same logic as GetOtherNode, because the port of each end is the node itself.
        ''' </summary>
        Public Function GetOtherPort(ByVal p As IGoPort) As GoLayoutLayeredDigraphNode
            Dim p2 As GoLayoutLayeredDigraphNode = TryCast(p, GoLayoutLayeredDigraphNode)
            If Me.ToNode Is p2 Then Return Me.FromNode
            If Me.FromNode Is p2 Then Return Me.ToNode
            Return Nothing
        End Function

        ''' <summary>
        ''' Explicit interface form; it returns the typed result of GetOtherNode widened to IGoNode.
        ''' </summary>
        Private Function IGoLink_GetOtherNode(ByVal n As IGoNode) As IGoNode Implements IGoLink.GetOtherNode
            Return GetOtherNode(n)
        End Function

        Private Function IGoLink_GetOtherPort(ByVal p As IGoPort) As IGoPort Implements IGoLink.GetOtherPort
            Return GetOtherPort(p)
        End Function

        ''' <summary>
        ''' Port-change notifications from IGoLink are ignored, and they are not forwarded to the
        ''' overridable OnPortChanged.
        ''' </summary>
        Private Sub IGoLink_OnPortChanged( _
                ByVal port As IGoPort, ByVal subhint As Integer, _
                ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As System.Drawing.RectangleF, _
                ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As System.Drawing.RectangleF) Implements IGoLink.OnPortChanged
        End Sub

        ''' <summary>
        ''' Same as the public Unlink; it does nothing while the link belongs to no network.
        ''' </summary>
        Private Sub IGoLink_Unlink() Implements IGoLink.Unlink
            If Not Me.Network Is Nothing Then Me.Network.DeleteLink(Me)
        End Sub

        Public Overridable Sub OnPortChanged(ByVal port As IGoPort, ByVal subhint As Integer, ByVal oldI As Integer, ByVal oldVal As Object, ByVal oldRect As System.Drawing.RectangleF, ByVal newI As Integer, ByVal newVal As Object, ByVal newRect As System.Drawing.RectangleF)
        End Sub

        ''' <summary>
        ''' Swaps the backing fields directly, so FromPort and ToPort swap too. The
        ''' PortFromPos/PortToPos and column-offset values stay where they were.
        ''' </summary>
        Public Sub ReverseLink()
            Dim tmp As GoLayoutLayeredDigraphNode = Me.myFromNode
            Me.myFromNode = Me.myToNode
            Me.myToNode = tmp
        End Sub

        Public Sub Unlink() Implements IGoLayoutNetworkLink.Unlink
            If Not Me.Network Is Nothing Then Me.Network.DeleteLink(Me)
        End Sub

        Public Property Forest() As Boolean
            Get
                Return Me.myForest
            End Get
            Set(ByVal value As Boolean)
                Me.myForest = value
            End Set
        End Property

        Public Property FromNode() As GoLayoutLayeredDigraphNode
            Get
                Return Me.myFromNode
            End Get
            Set(ByVal value As GoLayoutLayeredDigraphNode)
                Me.myFromNode = value
            End Set
        End Property

        ''' <summary>
        ''' Alias of FromNode that reads and writes the same field.
        ''' </summary>
        Public Property FromPort() As GoLayoutLayeredDigraphNode
            Get
                Return Me.myFromNode
            End Get
            Set(ByVal value As GoLayoutLayeredDigraphNode)
                Me.myFromNode = value
            End Set
        End Property

        Public Property GoObject() As GoObject Implements IGoLayoutNetworkLink.GoObject, IGoLink.GoObject
            Get
                Return Me.myGoObject
            End Get
            Set(ByVal value As GoObject)
                Me.myGoObject = value
            End Set
        End Property

        Public Property Network() As GoLayoutLayeredDigraphNetwork
            Get
                Return Me.myNetwork
            End Get
            Set(ByVal value As GoLayoutLayeredDigraphNetwork)
                Me.myNetwork = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only through IGoLink; the endpoint can only be assigned through the port setter or
        ''' the typed properties.
        ''' </summary>
        Private ReadOnly Property IGoLink_FromNode() As IGoNode Implements IGoLink.FromNode
            Get
                Return Me.myFromNode
            End Get
        End Property

        Private Property IGoLink_FromPort() As IGoPort Implements IGoLink.FromPort
            Get
                Return Me.myFromNode
            End Get
            Set(ByVal value As IGoPort)
                ' CType throws InvalidCastException for an IGoPort that is not a
                ' GoLayoutLayeredDigraphNode. A value of Nothing is stored as is.
                Me.myFromNode = CType(value, GoLayoutLayeredDigraphNode)
            End Set
        End Property

        Private ReadOnly Property IGoLink_ToNode() As IGoNode Implements IGoLink.ToNode
            Get
                Return Me.myToNode
            End Get
        End Property

        Private Property IGoLink_ToPort() As IGoPort Implements IGoLink.ToPort
            Get
                Return Me.myToNode
            End Get
            Set(ByVal value As IGoPort)
                ' Same rule as the from-port setter: a foreign port type throws, and Nothing
                ' clears the end.
                Me.myToNode = CType(value, GoLayoutLayeredDigraphNode)
            End Set
        End Property

        ''' <summary>
        ''' This and the next three integers are only stored here, and ReverseLink does not swap
        ''' them between the ends.
        ''' </summary>
        Public Property PortFromColOffset() As Integer
            Get
                Return Me.myPortFromColOffset
            End Get
            Set(ByVal value As Integer)
                Me.myPortFromColOffset = value
            End Set
        End Property

        Public Property PortFromPos() As Integer
            Get
                Return Me.myPortFromPos
            End Get
            Set(ByVal value As Integer)
                Me.myPortFromPos = value
            End Set
        End Property

        Public Property PortToColOffset() As Integer
            Get
                Return Me.myPortToColOffset
            End Get
            Set(ByVal value As Integer)
                Me.myPortToColOffset = value
            End Set
        End Property

        Public Property PortToPos() As Integer
            Get
                Return Me.myPortToPos
            End Get
            Set(ByVal value As Integer)
                Me.myPortToPos = value
            End Set
        End Property

        Public Property Rev() As Boolean
            Get
                Return Me.myRev
            End Get
            Set(ByVal value As Boolean)
                Me.myRev = value
            End Set
        End Property

        ''' <summary>
        ''' Checks for GoStroke first, then unwraps a GoLabeledLink to its RealLink. A Nothing or
        ''' any other object gives Nothing.
        ''' </summary>
        Public Overridable ReadOnly Property Stroke() As GoStroke Implements IGoLayoutNetworkLink.Stroke
            Get
                If TypeOf Me.GoObject Is GoStroke Then
                    Return DirectCast(Me.GoObject, GoStroke)
                End If
                If TypeOf Me.GoObject Is GoLabeledLink Then
                    Return DirectCast(Me.GoObject, GoLabeledLink).RealLink
                End If
                Return Nothing
            End Get
        End Property

        Public Property ToNode() As GoLayoutLayeredDigraphNode
            Get
                Return Me.myToNode
            End Get
            Set(ByVal value As GoLayoutLayeredDigraphNode)
                Me.myToNode = value
            End Set
        End Property

        ''' <summary>
        ''' Alias of ToNode that reads and writes the same field.
        ''' </summary>
        Public Property ToPort() As GoLayoutLayeredDigraphNode
            Get
                Return Me.myToNode
            End Get
            Set(ByVal value As GoLayoutLayeredDigraphNode)
                Me.myToNode = value
            End Set
        End Property

        Public Property UserFlags() As Integer Implements IGoLayoutNetworkLink.UserFlags
            Get
                Return Me.myFlags
            End Get
            Set(ByVal value As Integer)
                Me.myFlags = value
            End Set
        End Property

        ''' <summary>
        ''' Caller-owned data that this class stores and never inspects.
        ''' </summary>
        Public Property UserObject() As Object Implements IGoLayoutNetworkLink.UserObject
            Get
                Return Me.myLinkUserData
            End Get
            Set(ByVal value As Object)
                Me.myLinkUserData = value
            End Set
        End Property

        ''' <summary>
        ''' Only stored; no code in this class sets or reads it.
        ''' </summary>
        Public Property Valid() As Boolean
            Get
                Return Me.myValid
            End Get
            Set(ByVal value As Boolean)
                Me.myValid = value
            End Set
        End Property
    End Class
End Namespace

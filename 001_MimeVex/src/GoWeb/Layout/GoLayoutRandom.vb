Imports System
Imports System.Drawing

Namespace GoWeb.Layout
    ''' <summary>
    ''' A layout scheme that distributes nodes randomly.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.DesignTimeVisible(False)> _
    <System.ComponentModel.ToolboxItem(False)> _
    Public Class GoLayoutRandom
        Inherits GoLayout
#Region "Constructors"
        ''' <summary>
        ''' Constructs a layout scheme that distributes nodes randomly.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Override to return True for nodes that must keep their current position; PerformLayout
        ''' skips them. The base version returns False, so every node is moved.
        ''' </summary>
        Protected Overridable Function IsFixed(ByVal node As GoLayoutNetworkNode) As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Performs the random layout
        ''' </summary>
        Public Overrides Sub PerformLayout()
            If Me.Document Is Nothing Then
                Throw New InvalidOperationException("Must set the Document property to non-null")
            End If
            ' A network is built from Document only when none is set. A network assigned
            ' beforehand is used as it is, even if it no longer matches the document.
            If Me.Network Is Nothing Then
                Me.Network = New GoLayoutNetwork
                Me.Network.AddNodesAndLinksFromCollection(Me.Document, True)
            End If
            Me.RaiseProgress(0.0F)

            Dim pos As PointF
            Dim xr, yr As Integer

            Dim n As GoLayoutNetworkNode
            For Each n In Me.myNetwork.Nodes
                If Not Me.IsFixed(n) Then
                    pos = New PointF

                    xr = Me.myRand.Next()
                    yr = Me.myRand.Next()

                    ' Random.Next is never negative, so X stays from MinX to MaxX. For example,
                    ' with MinX = 10 and MaxX = 20 the divisor is 11, so xr Mod 11 gives 0 to 10
                    ' and X is 10 to 20. MaxX must not be less than MinX, or the divisor is zero
                    ' or negative.
                    pos.X = Me.MinX + (xr Mod (CSng(Math.Floor(Me.MaxX - Me.MinX)) + 1))
                    pos.Y = Me.MinY + (yr Mod (CSng(Math.Floor(Me.MaxY - Me.MinY)) + 1))

                    n.Center = pos
                    ' Each node is committed as soon as it is placed, not after the loop.
                    n.CommitPosition()
                End If
            Next
            Me.RaiseProgress(1.0F)
        End Sub
#End Region

#Region "Protected Properties"
        ''' <summary>
        ''' Clearing the network makes the next PerformLayout rebuild it from Document.
        ''' </summary>
        Protected Overrides Sub RemoveNetwork()
            Me.Network = Nothing
        End Sub
#End Region

#Region "Public Properties"
        Private myMaxX As Single
        ''' <summary>
        ''' Gets or sets the maximum value for the X coordinate, for the random distribution of nodes.
        ''' </summary>
        Public Property MaxX() As Single
            Get
                Return Me.myMaxX
            End Get
            Set(ByVal Value As Single)
                Me.myMaxX = Value
            End Set
        End Property

        Private myMaxY As Single
        ''' <summary>
        ''' Gets or sets the maximum value for the Y coordinate, for the random distribution of nodes.
        ''' </summary>
        Public Property MaxY() As Single
            Get
                Return Me.myMaxY
            End Get
            Set(ByVal Value As Single)
                Me.myMaxY = Value
            End Set
        End Property

        Private myMinX As Single
        ''' <summary>
        ''' Gets or sets the minimum value for the X coordinate, for the random distribution of nodes.
        ''' </summary>
        Public Property MinX() As Single
            Get
                Return Me.myMinX
            End Get
            Set(ByVal Value As Single)
                Me.myMinX = Value
            End Set
        End Property

        Private myMinY As Single
        ''' <summary>
        ''' Gets or sets the minimum value for the Y coordinate, for the random distribution of nodes.
        ''' </summary>
        Public Property MinY() As Single
            Get
                Return Me.myMinY
            End Get
            Set(ByVal Value As Single)
                Me.myMinY = Value
            End Set
        End Property

        Private myNetwork As GoLayoutNetwork
        <System.ComponentModel.Browsable(False)> _
        Public Overridable Property Network() As GoLayoutNetwork
            Get
                Return Me.myNetwork
            End Get
            Set(ByVal value As GoLayoutNetwork)
                Me.myNetwork = value
            End Set
        End Property

        ''' <summary>
        ''' Each instance has its own time-seeded Random. Two instances created in quick succession
        ''' can produce the same layout.
        ''' </summary>
        Private myRand As New Random
#End Region
    End Class

End Namespace

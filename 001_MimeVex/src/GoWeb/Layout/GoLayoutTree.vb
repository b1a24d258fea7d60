Imports System.ComponentModel
Imports System.Drawing

Namespace GoWeb.Layout

    ''' <summary>
    ''' A GoLayoutTree arranges the nodes of a document into one or more trees.
    ''' </summary>
    ''' <remarks>
    ''' Each root of a tree is positioned along the main arrangement. The children of
    ''' each node are laid out in a layer next to their parent, optionally wrapped into
    ''' several rows when a breadth limit is given, and optionally compacted into blocks.
    ''' </remarks>
    <Serializable()> _
    Public Class GoLayoutTree
        Inherits GoLayout

        ''' <summary>
        ''' Allocates and/or returns a shared array of PointF of the given length.
        ''' </summary>
        ''' <param name="len">The length of the returned array.
        ''' </param>
        ''' <remarks>
        ''' This operation does not synchronize.
        ''' </remarks>
        Friend Function AllocTempPointArray(ByVal len As Integer) As PointF()
            ' Allocate temporary one-dimensional arrays which are shared
            If myTempArrays Is Nothing Then
                ' The pool has ten slots, and each slot is a table of cached arrays indexed by
                ' array length. It is created lazily here, and is created again after
                ' deserialization because the field is marked NonSerialized.
                myTempArrays = New PointF(9)()() {}
            End If
            Dim i As Integer
            ' Each slot is searched in turn for a cached array of exactly len points; the first
            ' one found is taken out of its table before being returned, so no two callers ever
            ' hold the same array.
            For i = 0 To myTempArrays.Length - 1
                Dim tempsarray As PointF()() = myTempArrays(i)
                ' A slot whose table cannot be indexed by len gets a new, empty table with room
                ' for index len and at least 40 entries: len 50 gives a table of 51 entries, len 3
                ' gives 40. Any arrays cached in the replaced table are dropped.
                If tempsarray Is Nothing OrElse len >= tempsarray.Length Then
                    tempsarray = New PointF(Math.Max(len + 1, 40) - 1)() {}
                    myTempArrays(i) = tempsarray
                End If
                ' A reused array still holds the points its previous user left in it, so every
                ' caller must write each element before reading it; the callers in this class fill
                ' every entry they use.
                Dim array As PointF() = tempsarray(len)
                If array IsNot Nothing Then
                    tempsarray(len) = Nothing
                    Return array
                End If
            Next i
            ' When no slot has a cached array of this length, a new array of exactly len elements
            ' is allocated; len 0 gives an empty array.
            Return New PointF(len - 1) {}
        End Function

        ''' <summary>
        ''' Returns an array to the pool under its own length, in the first slot whose table is long
        ''' enough and has no array cached at that index. If no slot qualifies, or the pool was
        ''' never created, the array is simply left to the garbage collector. After this call the
        ''' caller must stop using the array, because a later AllocTempPointArray of the same length
        ''' can hand it out and overwrite it.
        ''' </summary>
        Friend Sub FreeTempPointArray(ByVal a As PointF())
            If myTempArrays IsNot Nothing Then
                ' The array's Length is the lookup key, so a must not be Nothing.
                Dim len As Integer = a.Length
                Dim i As Integer
                For i = 0 To myTempArrays.Length - 1
                    Dim tempsarray As PointF()() = myTempArrays(i)
                    If tempsarray IsNot Nothing AndAlso len < tempsarray.Length Then
                        If tempsarray(len) Is Nothing Then
                            tempsarray(len) = a
                            Return
                        End If
                    End If
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Assigns absolute positions to the node and all of its descendents,
        ''' recursively.  Relies on the node's relative position to its parent.
        ''' </summary>
        ''' <param name="n"></param>
        ''' <param name="p"></param>
        Friend Sub AssignAbsolutePositions(ByVal n As GoLayoutTreeNode, ByVal p As PointF)
            ' A root that Network.FindNode could not resolve arrives here as Nothing and is
            ' skipped without error.
            If n Is Nothing Then
                Return
            End If

            ' assign to the node's Position
            n.Position = p

            ' Each child's RelativePosition is measured from its parent's Position, so adding the
            ' two gives the child's absolute point, depth first. Example: parent at (10,10) and
            ' child relative (0,90) gives (10,100); a grandchild relative (20,90) then gives
            ' (30,190).
            Dim child As GoLayoutTreeNode
            For Each child In n.Children
                AssignAbsolutePositions(child, New PointF(p.X + child.RelativePosition.X, p.Y + child.RelativePosition.Y))
            Next child
        End Sub

        ''' <summary>
        ''' Scales leftover space according to the alignment: both centering modes take half, Start
        ''' takes none and End takes all of it. Example: off of 40 by 0 gives 20 for CenterSubtrees
        ''' or CenterChildren, 0 for Start and 40 for End. ShiftRelPosAlign and the block layout's
        ''' wide-parent case rely on this.
        ''' </summary>
        Private Shared Function AlignOffset(ByVal align As GoLayoutTreeAlignment, ByVal off As SizeF) As SizeF
            Select Case align
                Case GoLayoutTreeAlignment.CenterSubtrees
                    off.Width /= 2
                    off.Height /= 2
                    Return off
                Case GoLayoutTreeAlignment.CenterChildren
                    off.Width /= 2
                    off.Height /= 2
                    Return off
                Case GoLayoutTreeAlignment.Start
                    off.Width = 0
                    off.Height = 0
                    Return off
                Case GoLayoutTreeAlignment.[End]
                    Return off
                Case Else
                    ' An alignment value outside the four handled members, such as one cast from
                    ' an integer, raises an exception instead of being treated as one of them.
                    Throw New InvalidOperationException("Unhandled Alignment value " & align.ToString())
            End Select
        End Function

        ''' <summary>
        ''' Holds the document objects of the roots, not layout nodes; each stage maps them to
        ''' layout nodes through Network.FindNode. CreateTrees drops entries missing from the
        ''' network, and WalkTree removes any root that turns out to be a child of another tree.
        ''' </summary>
        Private myRoots As IGoCollection = New GoCollection()
        ''' <summary>
        ''' Assigning through the Network property also clears Roots and sets the network's Layout
        ''' back-reference.
        ''' </summary>
        Private myNetwork As GoLayoutTreeNetwork

        ''' <summary>
        ''' AlternateDefaults is the node whose properties are inherited instead of the parent's
        ''' under the LastParents and Alternating styles, as chosen by Mom.
        ''' </summary>
        Private myAlternateDefaults As GoLayoutTreeNode
        ''' <summary>
        ''' RootDefaults holds the layout-wide values that most public properties read and write,
        ''' and Mom returns it for the roots, so through inheritance it seeds every tree.
        ''' </summary>
        Private myRootDefaults As GoLayoutTreeNode
        Private myArrangement As GoLayoutTreeArrangement
        Private myPath As GoLayoutTreePath

        ''' <summary>
        ''' Gap left between consecutive trees by ArrangeTrees; only the Height is used for a
        ''' Vertical arrangement and only the Width for a Horizontal one.
        ''' </summary>
        Private myArrangementSpacing As SizeF = New SizeF(10.0F, 10.0F)
        ''' <summary>
        ''' Corner point at which the first tree's bounding box is placed when Arrangement is not
        ''' FixedRoots.
        ''' </summary>
        Private myArrangementOrigin As PointF = New PointF(10.0F, 10.0F)
        Private myStyle As GoLayoutTreeStyle

        ''' <summary>
        ''' The pool is excluded from serialization; AllocTempPointArray recreates it on first use
        ''' and FreeTempPointArray does nothing until then.
        ''' </summary>
        <NonSerialized()> _
        Private myTempArrays As PointF()()()

        Public Sub New()
            ' LicenseManager.Validate throws a LicenseException when no valid license is granted
            ' for this type, so construction fails in that case; a license object it returns is
            ' disposed at once because nothing here keeps it.
            Dim o As Object = LicenseManager.Validate(GetType(GoLayoutTree), Me)
            If o IsNot Nothing Then
                CType(o, IDisposable).Dispose()
            End If
            ' Both defaults nodes must exist before any forwarding property such as Angle or
            ' NodeSpacing is read or set.
            myRootDefaults = New GoLayoutTreeNode()
            myAlternateDefaults = New GoLayoutTreeNode()
        End Sub

        Public Sub New(ByVal layout As GoLayoutTree)
            ' Copies only the Document and the inherited properties of both defaults nodes; trees,
            ' roots and network are rebuilt by the next PerformLayout.
            If layout IsNot Nothing Then
                Me.Document = layout.Document
                ' Setting Network to Nothing goes through the property setter, which also clears
                ' Roots; Roots is then replaced so the copy shares no root collection with the
                ' source layout.
                Me.Network = Nothing ' don't copy the Network or the Roots
                Me.Roots = New GoCollection()
                ' do copy the properties
                myRootDefaults = New GoLayoutTreeNode()
                ' Fresh defaults nodes are filled by copying values, so later changes to one
                ' layout's defaults do not reach the other.
                myRootDefaults.CopyInheritedPropertiesFrom(layout.RootDefaults)
                myAlternateDefaults = New GoLayoutTreeNode()
                myAlternateDefaults.CopyInheritedPropertiesFrom(layout.AlternateDefaults)
            End If
        End Sub

        ''' <summary>
        ''' Collects the comments observing the node's object and enlarges the
        ''' node's bounds to leave room for them.
        ''' </summary>
        ''' <param name="n">The node that may have comments.</param>
        ''' <remarks>
        ''' The comments are kept in <c>GoLayoutTreeNode.Comments</c>; the space they need
        ''' depends on <c>GoLayoutTreeNode.CommentSpacing</c> and <c>GoLayoutTreeNode.CommentMargin</c>.
        ''' </remarks>
        Protected Overridable Sub AddComments(ByVal n As GoLayoutTreeNode)
            ' Here vertical means an exact Angle of 90 or 270, unlike the layout methods that
            ' round through OrthoAngle, so an angle such as 89 is treated as horizontal when
            ' reserving comment space.
            Dim ang As Single = n.Angle
            Dim vertical As Boolean = ang = 90 OrElse ang = 270
            Dim leaf As Boolean = n.ChildrenCount = 0
            Dim off As New System.Drawing.RectangleF
            Dim space As Single = 0
            ' Only GoComment observers that belong to the same document are collected. The gap
            ' before the first comment is 0, and space becomes CommentSpacing after it, so only
            ' later comments add a gap.
            For Each o As GoObject In n.GoObject.Observers
                If TypeOf o Is GoComment AndAlso o.Document Is Me.Document Then
                    If n.Comments Is Nothing Then
                        n.Comments = New GoCollection()
                    End If
                    n.Comments.Add(o)
                    ' A non-leaf in a vertical tree or a leaf in a horizontal tree gets a column
                    ' of comments beside it: width is the widest comment and height the sum of
                    ' heights plus gaps. Otherwise the comments form a row. Example in a column
                    ' with CommentSpacing 10: comments 30x10 and 40x15 give 40 wide and 10+10+15 =
                    ' 35 tall.
                    If (vertical AndAlso Not leaf) OrElse (Not vertical AndAlso leaf) Then
                        ' horizontal room
                        off.Width = Math.Max(off.Width, o.Width)
                        off.Height += o.Height + space
                    Else
                        ' vertical room
                        off.Width += o.Width + space
                        off.Height = Math.Max(off.Height, o.Height)
                    End If
                    space = n.CommentSpacing
                End If
            Next

            ' Nothing changes for a node without comments; in particular its Bounds and Focus stay
            ' as they were.
            If n.Comments IsNot Nothing AndAlso Not n.Comments.IsEmpty Then
                ' leave this much space for all comments
                If (vertical AndAlso Not leaf) OrElse (Not vertical AndAlso leaf) Then
                    ' The margin is added on the side the comments occupy; the extra depth across
                    ' that side only counts where the comments exceed the node. Example: node
                    ' 60x50, column 40x35, margin 20: width grows by 60 and height by max(0,
                    ' 35-50) = 0.
                    off.Width += n.CommentMargin
                    ' For a leaf in a tree growing toward negative coordinates (Angle above 135)
                    ' the comments go on the other side, matching LayoutComments, so the bounds
                    ' are extended toward negative X instead and Focus grows by the same width.
                    If ang > 135 Then
                        If leaf Then
                            off.X = -off.Width
                            n.Focus = New SizeF(n.Focus.Width + off.Width, n.Focus.Height)
                        End If
                    End If
                    off.Height = Math.Max(0, off.Height - n.Height)
                Else
                    ' Row case mirrors the column case: the margin is added to the height and only
                    ' width beyond the node's own width is added.
                    off.Height += n.CommentMargin
                    If ang > 135 Then
                        If leaf Then
                            ' A leaf in a tree growing toward negative coordinates puts its
                            ' comment row above the node, so the bounds grow upward and Focus
                            ' grows by the same height.
                            off.Y = -off.Height
                            n.Focus = New SizeF(n.Focus.Width, n.Focus.Height + off.Height)
                        End If
                    End If
                    off.Width = Math.Max(0, off.Width - n.Width)
                End If
                ' enlarge bounds to include only extra width/height, not doubling the size of the node
                n.Bounds = _
                    New RectangleF(n.Bounds.X + off.X, n.Bounds.Y + off.Y, n.Bounds.Width + off.Width, n.Bounds.Height + off.Height)
            End If
        End Sub

        ''' <summary>
        ''' Arranges all of the trees.
        ''' </summary>
        ''' <remarks>
        ''' This method establishes an absolute position for each root,
        ''' then employs AssignAbsolutePositions to set the absolute position of all
        ''' nodes in its tree.
        ''' </remarks>
        Protected Overridable Sub ArrangeTrees()
            Dim r As GoLayoutTreeNode
            Dim p As PointF
            ' With FixedRoots each tree is anchored at its root object's current Position, so
            ' neither ArrangementOrigin nor ArrangementSpacing is used and trees can overlap. A
            ' root not found in the network passes Nothing, which AssignAbsolutePositions ignores.
            If Me.Arrangement = GoLayoutTreeArrangement.FixedRoots Then
                ' Arranging the trees will use the current location of each root.
                Dim n As GoObject
                For Each n In Me.Roots
                    r = Me.Network.FindNode(n)
                    AssignAbsolutePositions(r, n.Position)
                Next n
            Else
                ' Arranging the trees will use spacing and the ArrangementOrigin to establish an
                ' absolute position.
                p = Me.ArrangementOrigin
                Dim n As GoObject
                For Each n In Me.Roots
                    r = Me.Network.FindNode(n)
                    If r IsNot Nothing Then
                        ' get the starting point for each root node
                        Dim d As PointF = p
                        ' SubtreeOffset is where the root sits inside its subtree's bounding box,
                        ' so adding it puts that box's corner at p. Example: p = (10,10) and
                        ' offset (45,0) put the root at (55,10).
                        d.X += r.SubtreeOffset.Width
                        d.Y += r.SubtreeOffset.Height
                        AssignAbsolutePositions(r, d)

                        ' choose a location for each subsequent root node
                        Select Case Me.Arrangement
                            Case GoLayoutTreeArrangement.Vertical
                                ' The next tree starts past this subtree's extent plus the
                                ' spacing. Example: origin Y 10, subtree height 200, spacing 10:
                                ' the second tree starts at Y 220.
                                p.Y += r.SubtreeSize.Height + Me.ArrangementSpacing.Height
                            Case GoLayoutTreeArrangement.Horizontal
                                p.X += r.SubtreeSize.Width + Me.ArrangementSpacing.Width
                            ' FixedRoots was handled above, so any other value raises an
                            ' exception, but only once a root has been resolved to a node.
                            Case Else
                                Throw New InvalidOperationException("Unhandled Arrangement value " & Me.Arrangement.ToString())
                        End Select
                    End If
                Next n

            End If
        End Sub

        ''' <summary>
        ''' Per-node hook called by AssignTree from each root downward, after inherited properties
        ''' are copied and before children are sorted; it does nothing unless overridden.
        ''' </summary>
        Protected Overridable Sub AssignTreeNodeValues(ByVal n As GoLayoutTreeNode)
        End Sub

        ' A node's angle is treated as 0, 90, 180 or 270 degrees, whichever is nearest.
        Friend Shared Function OrthoAngle(ByVal n As GoLayoutTreeNode) As Single
            ' Boundaries go to the lower quadrant: 100 gives 90, exactly 135 gives 90, 200 gives
            ' 180, 300 gives 270, and 320 gives 0. Angles of 45 or less, negative angles and those
            ' above 315 all give 0.
            Dim ang As Single = n.Angle
            If ang > 45 Then
                If ang <= 135 Then
                    Return 90
                End If
                If ang <= 225 Then
                    Return 180
                End If
                If ang <= 315 Then
                    Return 270
                End If
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Lays out a node's subtree, compacting the subtrees of its children into blocks
        ''' by merging their fringes.
        ''' </summary>
        Private Sub LayoutTreeBlock(ByVal node As GoLayoutTreeNode)
            ' A Nothing node is ignored, so LayoutTree can pass through an unresolved root.
            If node Is Nothing Then
                Return
            End If

            ' leaf objects have no children
            If node.ChildrenCount = 0 Then
                ' A leaf's subtree is the node itself. Its fringes are cleared so the parent's
                ' layout builds rectangular fringes from SubtreeSize instead of reading stale
                ' arrays.
                node.RelativePosition = New PointF(0, 0)
                node.SubtreeSize = node.Size
                node.SubtreeOffset = New SizeF(0, 0)
                node.LeftFringe = Nothing
                node.RightFringe = Nothing
                Return
            End If

            ' Vertical (90 or 270) places the children below or above the parent, with rows
            ' running along X; otherwise children go to the right or left with rows running along
            ' Y. Angles 180 and 270, the ones above 135, grow toward negative coordinates.
            Dim ang As Single = OrthoAngle(node)
            Dim vertical As Boolean = ang = 90 OrElse ang = 270

            ' first arrange the subtrees
            Dim breadth As Single = 0
            Dim child As GoLayoutTreeNode
            ' Children are laid out first, so their SubtreeSize, SubtreeOffset and fringes exist
            ' before this node is arranged. breadth ends as the widest single child subtree across
            ' the layer, against which wrapped rows are aligned.
            For Each child In node.Children
                Me.LayoutTree(child)

                ' record maximum breadth of each child subtree
                breadth = Math.Max(breadth, If(vertical, child.SubtreeSize.Width, child.SubtreeSize.Height))
            Next child

            Dim align As GoLayoutTreeAlignment = node.Alignment
            Dim start As Boolean = align = GoLayoutTreeAlignment.Start, [end] As Boolean = align = GoLayoutTreeAlignment.[End]

            ' and setup the layer and node spacing variables depending on the horizontal/vertical orientation
            Dim limit As Single = Math.Max(0, node.BreadthLimit)
            Dim layerspace As Single = node.LayerSpacing
            ' Layer spacing may be negative but never less than minus the node's own depth along
            ' the layer axis. Example: vertical node 30 tall with LayerSpacing -50 is clamped to
            ' -30, putting the children's layer level with the parent's top edge.
            If layerspace < (If(vertical, -node.Height, -node.Width)) Then
                layerspace = (If(vertical, -node.Height, -node.Width))
            End If
            Dim nodespace As Single = node.NodeSpacing
            ' A negative NodeIndent is treated as 0.
            Dim indent As Single = Math.Max(0, node.NodeIndent)
            Dim rowspace As Single = node.RowSpacing
            ' could be negative!
            Dim rowind As Single = 0
            ' RowIndent only applies for Start or End alignment, for RouteAroundCentered, or for
            ' RouteAroundLastParent on a node whose children are all leaves (MaxGenerationCount 1
            ' as computed by InitializeTree); otherwise wrapped rows are not indented.
            If start OrElse [end] OrElse node.RouteAroundCentered OrElse (node.RouteAroundLastParent AndAlso node.MaxGenerationCount = 1) Then
                rowind = Math.Max(0, node.RowIndent)
            End If

            ' extents of the children in both directions
            Dim maxwidth As Single = 0
            Dim maxup As Single = 0
            ' Extent of all rows before the current one across the row axis; each later child adds
            ' RowSpacing and its own size to it.
            Dim prevrowmaxtotal As Single = 0
            ' fringes from adjacent subtrees used for positioning
            Dim lfringe As PointF() = Nothing
            Dim rfringe As PointF() = Nothing
            ' Size of the combined subtree of the current row, matching lfringe and rfringe.
            Dim lsize As New SizeF(0, 0)
            ' In a vertical layout total is the row's running width and upoffset the row's
            ' position across; in a horizontal layout the roles swap.
            Dim total As Single = 0
            Dim upoffset As Single = 0
            Dim rowcount As Integer = 0
            Dim colcount As Integer = 0
            ' Index of the first child of the current row, so a finished row can be shifted as a
            ' unit.
            Dim rowbegin As Integer = 0

            Dim children As GoLayoutTreeNode() = node.Children
            Dim childrenIndex As Integer
            For childrenIndex = 0 To children.Length - 1
                child = children(childrenIndex)

                If vertical Then
                    ' if within the breadth limit, record into the current row
                    If limit > 0 AndAlso colcount > 0 Then
                        ' look ahead to see if we need to move over to a new "row"
                        If total + nodespace + child.SubtreeSize.Width > limit Then
                            ' shift the current row over so that it is flush with the rightmost node
                            If total < breadth Then
                                ' A finished row narrower than the widest child subtree is shifted
                                ' by the alignment's share of the gap: half when centering, all of
                                ' it for End, none for Start.
                                ShiftRelPosAlign(node, align, New SizeF(breadth - total, 0), rowbegin, childrenIndex - 1)
                            End If
                            ' reset for next row
                            rowcount += 1
                            colcount = 0
                            rowbegin = childrenIndex
                            prevrowmaxtotal = maxup
                            total = 0
                            ' The new row starts past every earlier row plus RowSpacing, in the
                            ' negative direction for angles above 135. Example: maxup 80 and
                            ' RowSpacing 25 give an offset of 105, or -105 for 270.
                            upoffset = If(ang > 135, -maxup - rowspace, maxup + rowspace)
                        End If
                    End If
                    ' The row's offset across the layer is recorded on the link or links from the
                    ' parent before final positions are known.
                    RecordMidPoints(child, New PointF(0, upoffset))

                    ' do rightwards fringe merging
                    Dim spacing As Single = 0
                    ' The first child of a row starts the row's outline with its own fringes and
                    ' size.
                    If colcount = 0 Then
                        ' the first child of a row just uses its own fringes
                        lfringe = child.LeftFringe
                        rfringe = child.RightFringe
                        lsize = child.SubtreeSize
                        ' A leaf has no fringes, and a child growing in another direction has
                        ' fringes in a different orientation, so both are replaced by a rectangle
                        ' from SubtreeSize: the left fringe runs down X = 0 and the right fringe
                        ' down X = width, each ordered by increasing Y.
                        If lfringe Is Nothing OrElse rfringe Is Nothing OrElse ang <> OrthoAngle(child) Then
                            lfringe = Me.AllocTempPointArray(2)
                            rfringe = Me.AllocTempPointArray(2)
                            lfringe(0) = New PointF(0, 0)
                            lfringe(1) = New PointF(0, lsize.Height)
                            rfringe(0) = New PointF(lsize.Width, 0)
                            rfringe(1) = New PointF(rfringe(0).X, lfringe(1).Y)
                        End If
                    Else
                        ' merge in children into the current subtree's fringes
                        spacing = MergeFringes(node, child, lfringe, rfringe, lsize)
                        ' but shift the row if necessary
                        ' to account for width of the node
                        If total < child.SubtreeSize.Width AndAlso spacing < 0 Then
                            ShiftRelPos(node, New SizeF(-spacing, 0), rowbegin, childrenIndex - 1)
                            ShiftFringe(lfringe, New SizeF(-spacing, 0))
                            ShiftFringe(rfringe, New SizeF(-spacing, 0))
                            spacing = 0
                        End If
                    End If
                    ' For now RelativePosition is the child subtree's box corner inside the
                    ' children block; the conversion to a parent-relative node position happens
                    ' after alignment.
                    child.RelativePosition = New PointF(spacing, upoffset)
                    maxwidth = Math.Max(maxwidth, lsize.Width)
                    ' Depth of the block counts earlier rows, the RowSpacing between rows and this
                    ' child. Example: earlier rows 80, RowSpacing 25 and a child 60 deep give 165.
                    maxup = Math.Max(maxup, prevrowmaxtotal + (If(rowcount = 0, 0, rowspace)) + child.SubtreeSize.Height)
                    ' The row width comes from the merged size, so a child nesting into gaps of
                    ' earlier children can leave it smaller than a plain sum.
                    total = lsize.Width
                Else
                    ' not vertical
                    ' if within the breadth limit, record into the current row
                    If limit > 0 AndAlso colcount > 0 Then
                        ' look ahead to see if we need to move over to a new "row"
                        If upoffset + nodespace + child.SubtreeSize.Height > limit Then
                            ' shift the current row over so that it is flush with the rightmost node
                            If upoffset < breadth Then
                                ' Horizontal counterpart of the row shift: a column shorter than
                                ' the tallest child subtree is moved by the alignment's share
                                ' along Y.
                                ShiftRelPosAlign(node, align, New SizeF(0, breadth - upoffset), rowbegin, childrenIndex - 1)
                            End If
                            ' reset for next row
                            rowcount += 1
                            colcount = 0
                            rowbegin = childrenIndex
                            prevrowmaxtotal = maxwidth
                            upoffset = 0
                            ' The next column starts past every earlier column plus RowSpacing,
                            ' leftward for 180.
                            total = If(ang > 135, -maxwidth - rowspace, maxwidth + rowspace)
                        End If
                    End If
                    ' In a horizontal layout the offset recorded on the link is the column's X
                    ' position.
                    RecordMidPoints(child, New PointF(total, 0))

                    ' do downwards fringe merging
                    Dim spacing As Single = 0
                    If colcount = 0 Then
                        ' the first child of a row just uses its own fringes
                        lfringe = child.LeftFringe
                        rfringe = child.RightFringe
                        lsize = child.SubtreeSize
                        ' Horizontal rectangle fringes run along the top edge (Y = 0) and the
                        ' bottom edge (Y = height), each ordered by increasing X.
                        If lfringe Is Nothing OrElse rfringe Is Nothing OrElse ang <> OrthoAngle(child) Then
                            lfringe = Me.AllocTempPointArray(2)
                            rfringe = Me.AllocTempPointArray(2)
                            lfringe(0) = New PointF(0, 0)
                            lfringe(1) = New PointF(lsize.Width, 0)
                            rfringe(0) = New PointF(0, lsize.Height)
                            rfringe(1) = New PointF(lfringe(1).X, rfringe(0).Y)
                        End If
                    Else
                        ' merge in children into the current subtree's fringes
                        spacing = MergeFringes(node, child, lfringe, rfringe, lsize)
                        ' but shift the row if necessary
                        ' to account for height of the node
                        If upoffset < child.SubtreeSize.Height AndAlso spacing < 0 Then
                            ' Horizontal counterpart: earlier children and the outline move down
                            ' by -spacing so the new child starts at Y 0.
                            ShiftRelPos(node, New SizeF(0, -spacing), rowbegin, childrenIndex - 1)
                            ShiftFringe(lfringe, New SizeF(0, -spacing))
                            ShiftFringe(rfringe, New SizeF(0, -spacing))
                            spacing = 0
                        End If
                    End If
                    child.RelativePosition = New PointF(total, spacing)
                    maxup = Math.Max(maxup, lsize.Height)
                    ' Width of the block counts earlier columns, RowSpacing and this child.
                    maxwidth = Math.Max(maxwidth, prevrowmaxtotal + (If(rowcount = 0, 0, rowspace)) + child.SubtreeSize.Width)
                    upoffset = lsize.Height
                End If

                colcount += 1
            Next childrenIndex

            ' if there is more than one row, align or indent them
            If rowcount > 0 Then

                ' With wrapped rows the block's depth also gains the positive part of
                ' LayerSpacing.
                If vertical Then
                    maxup += Math.Max(0, layerspace)
                    If total < maxwidth Then
                        ' The last row is aligned against the widest row, using the same alignment
                        ' share as the earlier rows.
                        ShiftRelPosAlign(node, align, New SizeF(maxwidth - total, 0), rowbegin, (children.Length - 1))
                    End If

                    ' Every row moves forward by RowIndent except under End alignment, but the
                    ' block grows by it in both cases. Example: RowIndent 10 adds 10 to each
                    ' child's X and makes a 300-wide block 310.
                    If rowind > 0 Then
                        If Not [end] Then
                            ShiftRelPos(node, New SizeF(rowind, 0), 0, (children.Length - 1))
                        End If
                        maxwidth += rowind
                    End If
                Else
                    ' Horizontal counterpart: the block's width gains the positive part of
                    ' LayerSpacing, and the last column is aligned and indented along Y.
                    maxwidth += Math.Max(0, layerspace)
                    If upoffset < maxup Then
                        ShiftRelPosAlign(node, align, New SizeF(0, maxup - upoffset), rowbegin, (children.Length - 1))
                    End If

                    If rowind > 0 Then
                        If Not [end] Then
                            ShiftRelPos(node, New SizeF(0, rowind), 0, (children.Length - 1))
                        End If
                        maxup += rowind
                    End If
                End If
            End If

            ' now position the node relative to its children
            Dim totaloffset As New SizeF(0, 0)
            Dim aoff As SizeF
            Select Case align

                Case GoLayoutTreeAlignment.CenterSubtrees
                    If Not vertical Then
                        ' CenterSubtrees centers the parent over the whole children block, less
                        ' the indent. Example: block 300 wide, parent 60 wide, no indent: offset
                        ' (300-60)/2 = 120.
                        totaloffset.Height += (maxup - node.Height - indent) / 2
                    Else
                        totaloffset.Width += (maxwidth - node.Width - indent) / 2
                    End If

                Case GoLayoutTreeAlignment.CenterChildren
                    ' with a single row, center on the children
                    If rowcount <= 0 Then
                        Dim cntr As Integer = node.ChildrenCount
                        If vertical Then
                            Dim first As PointF = node.Children(0).RelativePosition
                            Dim firstk As Single = first.X + node.Children(0).SubtreeOffset.Width
                            Dim last As PointF = node.Children((cntr - 1)).RelativePosition
                            Dim lastk As Single = last.X + node.Children((cntr - 1)).SubtreeOffset.Width + _
                                node.Children((cntr - 1)).Width
                            totaloffset.Width += firstk + ((lastk - firstk - node.Width - indent) / 2)
                        Else
                            Dim firstk As Single = node.Children(0).RelativePosition.Y + node.Children(0).SubtreeOffset.Height
                            Dim lastk As PointF = node.Children((cntr - 1)).RelativePosition
                            Dim lasttwok As Single = lastk.Y + node.Children((cntr - 1)).SubtreeOffset.Height + _
                                node.Children((cntr - 1)).Height
                            totaloffset.Height += firstk + ((lasttwok - firstk - node.Height - indent) / 2)
                        End If
                    Else
                        ' same as CenterSubtrees
                        If Not vertical Then
                            totaloffset.Height += (maxup - node.Height - indent) / 2
                        Else
                            totaloffset.Width += (maxwidth - node.Width - indent) / 2
                        End If
                    End If

                ' Start pulls the offset back by the indent; the negative value is moved into the
                ' children's fringe offset below, which leaves the children indented from the
                ' parent.
                Case GoLayoutTreeAlignment.Start
                    If Not vertical Then
                        totaloffset.Height -= indent
                        maxup += indent
                    Else
                        totaloffset.Width -= indent
                        maxwidth += indent
                    End If

                ' End puts the parent at the far end of the block, past it by the indent, and
                ' grows the extent by the indent.
                Case GoLayoutTreeAlignment.[End]
                    If Not vertical Then
                        totaloffset.Height += maxup - node.Height + indent
                        maxup += indent
                    Else
                        totaloffset.Width += maxwidth - node.Width + indent
                        maxwidth += indent
                    End If

                Case Else
                    Throw New InvalidOperationException("Unhandled Alignment value " & align.ToString())
            End Select

            ' now really set the relative positions of the children with respect to the parent
            For Each child In node.Children
                If vertical Then
                    ' Converts the block position to a position relative to the parent node:
                    ' adding SubtreeOffset targets the child node rather than its box, and
                    ' subtracting totaloffset measures from the parent. Example at 90: parent 40
                    ' tall, LayerSpacing 50, child offset 0: Y = row offset + 90. At 270 the child
                    ' box ends LayerSpacing above the parent.
                    child.RelativePosition = New PointF(child.RelativePosition.X + child.SubtreeOffset.Width - totaloffset.Width, child.RelativePosition.Y + (If(ang > 135, -child.SubtreeSize.Height + child.SubtreeOffset.Height - layerspace, node.Height + layerspace + child.SubtreeOffset.Height)))
                Else
                    child.RelativePosition = New PointF(child.RelativePosition.X + (If(ang > 135, -child.SubtreeSize.Width + child.SubtreeOffset.Width - layerspace, node.Width + layerspace + child.SubtreeOffset.Width)), child.RelativePosition.Y + child.SubtreeOffset.Height - totaloffset.Height)
                End If
            Next child

            ' figure out how much the children's fringes must be offset
            aoff = New SizeF(0, 0)
            If vertical Then
                ' A parent wider than its children block defines the subtree width; the block is
                ' moved by the alignment's share of the difference and the parent sits at 0.
                If node.Width > maxwidth Then
                    aoff = AlignOffset(align, New SizeF(node.Width - maxwidth, 0))
                    maxwidth = node.Width
                    totaloffset.Width = 0
                End If
                ' A negative offset, from Start indentation or a parent wider than a centered
                ' block, cannot put the parent left of its box, so the parent goes to 0 and the
                ' children's fringes move right instead.
                If totaloffset.Width < 0 Then
                    aoff.Width -= totaloffset.Width
                    totaloffset.Width = 0
                End If

                ' Growing upward, the parent sits below the block, so its offset includes the
                ' block's depth and the layer spacing.
                If ang > 135 Then
                    totaloffset.Height += maxup + layerspace
                End If
                ' Subtree depth is block + spacing + parent, but never less than either part
                ' alone, which matters when LayerSpacing is negative. Example: block 200, parent
                ' 40, spacing 50 give 290; spacing -40 gives max(200, 40, 200) = 200.
                maxup = Math.Max(Math.Max(maxup, node.Height), maxup + node.Height + layerspace)
                ' Children's fringe points are offset by the parent's depth plus LayerSpacing
                ' along the layer axis.
                aoff.Height += node.Height + layerspace
            Else
                ' not vertical
                If ang > 135 Then
                    totaloffset.Width += maxwidth + layerspace
                End If
                ' Horizontal counterpart: the subtree width is parent + spacing + block, never
                ' less than either alone, and a taller parent takes over the height.
                maxwidth = Math.Max(Math.Max(maxwidth, node.Width), maxwidth + node.Width + layerspace)

                If node.Height > maxup Then
                    aoff = AlignOffset(align, New SizeF(0, node.Height - maxup))
                    maxup = node.Height
                    totaloffset.Height = 0
                End If
                If totaloffset.Height < 0 Then
                    aoff.Height -= totaloffset.Height
                    totaloffset.Height = 0
                End If

                aoff.Width += node.Width + layerspace
            End If

            ' create the fringes of the whole subtree
            Dim newlfringe As PointF()
            Dim newrfringe As PointF()
            ' With wrapped rows the detailed outline is dropped and the children are represented
            ' as a plain rectangle of two points per fringe; indices 0 and 1 are reserved for the
            ' parent's edge, filled below.
            If rowcount > 0 Then
                newlfringe = Me.AllocTempPointArray(4)
                newrfringe = Me.AllocTempPointArray(4)
                If vertical Then
                    newlfringe(2) = New PointF(0, node.Height + layerspace)
                    newlfringe(3) = New PointF(newlfringe(2).X, maxup)
                    newrfringe(2) = New PointF(maxwidth, newlfringe(2).Y)
                    newrfringe(3) = New PointF(newrfringe(2).X, newlfringe(3).Y)
                Else
                    newlfringe(2) = New PointF(node.Width + layerspace, 0)
                    newlfringe(3) = New PointF(maxwidth, newlfringe(2).Y)
                    newrfringe(2) = New PointF(newlfringe(2).X, maxup)
                    newrfringe(3) = New PointF(newlfringe(3).X, newrfringe(2).Y)
                End If
            Else
                ' With a single row the merged outline is copied after the two reserved parent
                ' points, shifted into subtree coordinates by aoff.
                Dim loff As Integer
                Dim roff As Integer
                newlfringe = Me.AllocTempPointArray(lfringe.Length + 2)
                newrfringe = Me.AllocTempPointArray(rfringe.Length + 2)
                For loff = 0 To lfringe.Length - 1
                    Dim ap As PointF = lfringe(loff)
                    newlfringe(loff + 2) = New PointF(ap.X + aoff.Width, ap.Y + aoff.Height)
                Next loff
                For roff = 0 To rfringe.Length - 1
                    Dim ap As PointF = rfringe(roff)
                    newrfringe(roff + 2) = New PointF(ap.X + aoff.Width, ap.Y + aoff.Height)
                Next roff
            End If
            If vertical Then
                ' The left fringe begins with the parent's left side, from Y 0 to its bottom.
                ' Children points at index 2 or 3 that lie above the parent's bottom and right of
                ' its left side are moved down to the bottom, so the outline's Y never goes back
                ' above the parent.
                newlfringe(0) = New PointF(totaloffset.Width, 0)
                newlfringe(1) = New PointF(newlfringe(0).X, node.Height)
                If newlfringe(2).Y < node.Height AndAlso newlfringe(2).X > newlfringe(0).X Then
                    newlfringe(2).Y = node.Height
                End If
                If newlfringe(3).Y < node.Height AndAlso newlfringe(3).X > newlfringe(0).X Then
                    newlfringe(3).Y = node.Height
                End If
                newrfringe(0) = New PointF(totaloffset.Width + node.Width, 0)
                newrfringe(1) = New PointF(newrfringe(0).X, node.Height)
                ' ltmp keeps the parent's lower right corner. When the first children points lie
                ' above the parent's bottom and right of its right side, they move ahead of that
                ' corner, so the right fringe follows whichever outline sticks out further.
                Dim ltmp As PointF = newrfringe(1)
                If newrfringe(2).Y < node.Height AndAlso newrfringe(2).X > newrfringe(0).X Then
                    newrfringe(1) = newrfringe(2)
                End If
                If newrfringe(3).Y < node.Height AndAlso newrfringe(3).X > newrfringe(0).X Then
                    newrfringe(2) = newrfringe(3)
                    newrfringe(3) = ltmp
                End If
            Else
                newlfringe(0) = New PointF(0, totaloffset.Height)
                newlfringe(1) = New PointF(node.Width, newlfringe(0).Y)
                ' Horizontal counterpart: the left fringe begins with the parent's top edge, and
                ' children points left of the parent's right side but below its top are moved out
                ' to its right side.
                If newlfringe(2).X < node.Width AndAlso newlfringe(2).Y > newlfringe(0).Y Then
                    newlfringe(2).X = node.Width
                End If
                If newlfringe(3).X < node.Width AndAlso newlfringe(3).Y > newlfringe(0).Y Then
                    newlfringe(3).X = node.Width
                End If
                newrfringe(0) = New PointF(0, totaloffset.Height + node.Height)
                newrfringe(1) = New PointF(node.Width, newrfringe(0).Y)
                ' Horizontal counterpart of the corner swap, so the bottom fringe follows
                ' whichever outline sticks out further below.
                Dim ltmp As PointF = newrfringe(1)
                If newrfringe(2).X < node.Width AndAlso newrfringe(2).Y > newrfringe(0).Y Then
                    newrfringe(1) = newrfringe(2)
                End If
                If newrfringe(3).X < node.Width AndAlso newrfringe(3).Y > newrfringe(0).Y Then
                    newrfringe(2) = newrfringe(3)
                    newrfringe(3) = ltmp
                End If
            End If
            ' Returns the working fringes to the pool. With a single child these are the very
            ' arrays the child still references through LeftFringe and RightFringe, so those
            ' fields must not be read after this point.
            Me.FreeTempPointArray(lfringe)
            Me.FreeTempPointArray(rfringe)
            ' The new pool arrays now belong to this node until its parent's layout merges or
            ' frees them.
            node.LeftFringe = newlfringe
            node.RightFringe = newrfringe
            node.SubtreeOffset = totaloffset
            node.SubtreeSize = New SizeF(maxwidth, maxup)
        End Sub

        ''' <summary>
        ''' Places the comments gathered by AddComments around the node's document object on the
        ''' side AddComments reserved, so it must run after the node's position is committed.
        ''' </summary>
        Protected Overridable Sub LayoutComments(ByVal n As GoLayoutTreeNode)
            If n.Comments IsNot Nothing Then
                Dim gon As GoObject = n.GoObject
                Dim ang As Single = n.Angle
                Dim vertical As Boolean = ang = 90 OrElse ang = 270
                Dim leaf As Boolean = n.ChildrenCount = 0
                Dim space As Single = 0

                Dim o As GoObject
                For Each o In n.Comments
                    ' This side test repeats AddComments exactly, including the exact 90 or 270
                    ' check, so the comments land where room was reserved.
                    If (vertical AndAlso Not leaf) OrElse (Not vertical AndAlso leaf) Then
                        ' beside the node, stacking the comments vertically
                        If ang > 135 AndAlso leaf Then
                            ' extend to the other direction
                            o.Position = _
                                New PointF(gon.Left - n.CommentMargin - o.Width, gon.Top + space)
                        Else
                            ' extend in our layout direction
                            o.Position = _
                                New PointF(gon.Right + n.CommentMargin, gon.Top + space)
                        End If
                        ' Each comment in the column starts below the previous one plus
                        ' CommentSpacing. Example: heights 10 and 15 with spacing 10 put their
                        ' tops at the node's Top and Top + 20.
                        space += o.Height + n.CommentSpacing
                    Else
                        ' above or below the node, placing the comments side by side
                        If ang > 135 AndAlso leaf Then
                            ' extend to the other direction
                            o.Position = _
                                New PointF(gon.Left + space, gon.Top - n.CommentMargin - o.Height)
                        Else
                            ' extend in our layout direction
                            o.Position = _
                                New PointF(gon.Left + space, gon.Bottom + n.CommentMargin)
                        End If
                        ' Each comment in the row starts right of the previous one plus
                        ' CommentSpacing.
                        space += o.Width + n.CommentSpacing
                    End If
                    ' Comments that have routes, such as ones drawn with a link to their node, are
                    ' rerouted after being moved.
                    Dim routable As IGoRoutable = TryCast(o, IGoRoutable)
                    If routable IsNot Nothing Then
                        routable.UpdateRoute()
                    End If
                Next o

            End If
        End Sub

        ''' <summary>
        ''' Positions each node in the GoLayoutTreeNetwork and every link that
        ''' connects to those nodes in the GoLayoutTreeNetwork.
        ''' </summary>
        Public Overridable Sub LayoutNodesAndLinks()
            ' The moves are bracketed by RaiseChanging and RaiseChanged calls with the same code,
            ' and routing is suspended while nodes and comments move.
            Dim doc As GoDocument = Me.Document
            doc.RaiseChanging(220, 0, Nothing)
            doc.SuspendsRouting = True
            ' Port spots are set first so that the routing step below uses them.
            Me.SetPortSpotsAll()
            ' first just move the nodes
            Dim n As GoLayoutTreeNode
            For Each n In Me.Network.Nodes
                ' Nodes are committed before comments, because LayoutComments reads each node
                ' object's committed edges.
                n.CommitPosition()
            Next n
            For Each n In Me.Network.Nodes
                Me.LayoutComments(n)
            Next n
            doc.SuspendsRouting = False

            ' now route everything and then commit the link positions
            Dim nodesandlinks As IGoCollection = Me.Network.GetNodesAndLinks(Nothing)
            ' Only after routing are the link positions committed, so they reflect the final node
            ' positions.
            doc.DoDelayedRouting(nodesandlinks)
            Dim link As GoLayoutTreeLink
            For Each link In Me.Network.Links
                link.CommitPosition()
            Next link
            doc.RaiseChanged(220, 0, Nothing, 0, Nothing, GoObject.NullRect, 0, Nothing, GoObject.NullRect)
        End Sub

        ''' <summary>
        ''' Compaction is read from the layout, that is from RootDefaults, not from the node, so
        ''' every subtree in a run uses the same method. Both methods call back into LayoutTree for
        ''' each child, so an override affects every subtree.
        ''' </summary>
        Protected Overridable Sub LayoutTree(ByVal n As GoLayoutTreeNode)
            If n IsNot Nothing Then
                Select Case Me.Compaction
                    Case GoLayoutTreeCompaction.None
                        LayoutTreeNone(n)
                        Exit Select

                    Case GoLayoutTreeCompaction.Block
                        LayoutTreeBlock(n)
                        Exit Select

                    Case Else
                        Throw New InvalidOperationException("Unhandled Compaction value " & Me.Compaction.ToString())
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Places each child's full subtree box side by side without merging fringes, but with the
        ''' same row wrapping, alignment and parent placement steps as the block method; it neither
        ''' reads nor writes fringes.
        ''' </summary>
        Private Sub LayoutTreeNone(ByVal node As GoLayoutTreeNode)
            If node Is Nothing Then
                Return
            End If

            ' leaf objects have no children
            If node.ChildrenCount = 0 Then
                ' A leaf's subtree is just the node; its fringes are left untouched because this
                ' method never reads them.
                node.RelativePosition = New PointF(0, 0)
                node.SubtreeSize = node.Size
                node.SubtreeOffset = New SizeF(0, 0)
                Return
            End If

            Dim ang As Single = OrthoAngle(node)
            Dim vertical As Boolean = ang = 90 OrElse ang = 270

            ' first arrange the subtrees
            Dim breadth As Single = 0
            Dim child As GoLayoutTreeNode
            For Each child In node.Children
                Me.LayoutTree(child)
                ' record maximum breadth of all of the child arrangements
                breadth = Math.Max(breadth, If(vertical, child.SubtreeSize.Width, child.SubtreeSize.Height))
            Next child

            Dim align As GoLayoutTreeAlignment = node.Alignment
            Dim start As Boolean = align = GoLayoutTreeAlignment.Start
            Dim [end] As Boolean = align = GoLayoutTreeAlignment.[End]

            ' and setup the layer and node spacing variables depending on the horizontal/vertical orientation
            Dim limit As Single = Math.Max(0, node.BreadthLimit)
            Dim layerspace As Single = node.LayerSpacing
            If layerspace < (If(vertical, -node.Height, -node.Width)) Then
                layerspace = (If(vertical, -node.Height, -node.Width))
            End If
            Dim nodespace As Single = node.NodeSpacing
            Dim indent As Single = Math.Max(0, node.NodeIndent)
            ' Gap before the first child of each row: the full indent for Start, none for End,
            ' half otherwise. Example: NodeIndent 20 with centered alignment gives 10.
            Dim firstindent As Single = If(start, indent, If([end], 0, indent / 2))
            Dim rowspace As Single = node.RowSpacing
            ' could be negative!
            Dim rowind As Single = 0
            If start OrElse [end] OrElse node.RouteAroundCentered OrElse (node.RouteAroundLastParent AndAlso node.MaxGenerationCount = 1) Then
                rowind = Math.Max(0, node.RowIndent)
            End If

            ' extents of the children in both directions
            Dim maxwidth As Single = 0
            Dim maxup As Single = 0
            Dim prevrowmaxtotal As Single = 0
            Dim total As Single = 0
            Dim upoffset As Single = 0
            Dim rowcount As Integer = 0
            Dim colcount As Integer = 0
            Dim rowbegin As Integer = 0

            ' find the total size of the current layer of nodes and set the relative middle points for each node
            Dim children As GoLayoutTreeNode() = node.Children
            Dim childrenIndex As Integer
            For childrenIndex = 0 To children.Length - 1
                child = children(childrenIndex)
                If vertical Then
                    ' if within the breadth limit, record into the current row
                    If limit > 0 AndAlso colcount > 0 Then
                        ' look ahead to see if we need to move over to a new "row"
                        If total + nodespace + child.SubtreeSize.Width > limit Then
                            ' shift the current row over so that it is flush with the rightmost node
                            If total < breadth Then
                                ' Same row shift as in the block method: a finished row narrower
                                ' than the widest child subtree moves by the alignment's share of
                                ' the gap.
                                ShiftRelPosAlign(node, align, New SizeF(breadth - total, 0), rowbegin, childrenIndex - 1)
                            End If
                            rowcount += 1
                            colcount = 0
                            rowbegin = childrenIndex
                            prevrowmaxtotal = maxup
                            total = 0
                            ' The next row starts past every earlier row plus RowSpacing, upward
                            ' for 270.
                            upoffset = If(ang > 135, -maxup - rowspace, maxup + rowspace)
                        End If
                    End If
                    If colcount = 0 Then
                        ' The first child of a row is preceded by firstindent instead of
                        ' NodeSpacing; nodespace is restored after each child.
                        nodespace = firstindent
                    End If
                    RecordMidPoints(child, New PointF(0, upoffset))
                    ' Children sit at the running width plus the gap. Example: firstindent 0,
                    ' NodeSpacing 20, widths 40 and 60: X values 0 and 60, with total and maxwidth
                    ' ending at 120.
                    child.RelativePosition = New PointF(total + nodespace, upoffset)
                    maxwidth = Math.Max(maxwidth, total + nodespace + child.SubtreeSize.Width)
                    maxup = Math.Max(maxup, prevrowmaxtotal + (If(rowcount = 0, 0, rowspace)) + child.SubtreeSize.Height)
                    total += nodespace + child.SubtreeSize.Width
                Else
                    ' not vertical
                    ' if within the breadth limit, record into the current row
                    If limit > 0 AndAlso colcount > 0 Then
                        ' look ahead to see if we need to move over to a new "row"
                        If upoffset + nodespace + child.SubtreeSize.Height > limit Then
                            ' shift the current row over so that it is flush with the rightmost node
                            If upoffset < breadth Then
                                ShiftRelPosAlign(node, align, New SizeF(0, breadth - upoffset), rowbegin, childrenIndex - 1)
                            End If
                            ' reset for next row
                            rowcount += 1
                            colcount = 0
                            rowbegin = childrenIndex
                            prevrowmaxtotal = maxwidth
                            upoffset = 0
                            ' The next column starts past every earlier column plus RowSpacing,
                            ' leftward for 180.
                            total = If(ang > 135, -maxwidth - rowspace, maxwidth + rowspace)
                        End If
                    End If
                    If colcount = 0 Then
                        nodespace = firstindent
                    End If
                    RecordMidPoints(child, New PointF(total, 0))
                    ' In a horizontal layout the gap is applied along Y, the running column
                    ' height.
                    child.RelativePosition = New PointF(total, upoffset + nodespace)
                    maxup = Math.Max(maxup, upoffset + nodespace + child.SubtreeSize.Height)
                    maxwidth = Math.Max(maxwidth, prevrowmaxtotal + (If(rowcount = 0, 0, rowspace)) + child.SubtreeSize.Width)
                    upoffset += nodespace + child.SubtreeSize.Height
                End If

                colcount += 1
                ' Restores the normal gap after firstindent was used for a row's first child.
                nodespace = node.NodeSpacing
            Next childrenIndex

            If rowcount > 0 Then
                ' there was more than one row
                If vertical Then
                    maxup += Math.Max(0, layerspace)
                    If total < maxwidth Then
                        ' shift the last row over so that it is flush with the rightmost node
                        ShiftRelPosAlign(node, align, New SizeF(maxwidth - total, 0), rowbegin, (children.Length - 1))
                    End If

                    If rowind > 0 Then
                        ' shift all rows forward
                        If Not [end] Then
                            ' All rows move forward by RowIndent except under End alignment; the
                            ' extent grows by it in both cases.
                            ShiftRelPos(node, New SizeF(rowind, 0), 0, (children.Length - 1))
                        End If
                        maxwidth += rowind
                    End If
                Else
                    ' not vertical
                    maxwidth += Math.Max(0, layerspace)
                    If upoffset < maxup Then
                        ' Horizontal counterpart: the last column is aligned against the tallest
                        ' column along Y.
                        ShiftRelPosAlign(node, align, New SizeF(0, maxup - upoffset), rowbegin, (children.Length - 1))
                    End If

                    If rowind > 0 Then
                        ' shift all rows forward
                        If Not [end] Then
                            ShiftRelPos(node, New SizeF(0, rowind), 0, (children.Length - 1))
                        End If
                        maxup += rowind
                    End If
                End If
            End If

            ' now position the node relative to its children
            Dim totaloffset As New SizeF(0, 0)
            Select Case align

                Case GoLayoutTreeAlignment.CenterSubtrees
                    If Not vertical Then
                        ' Parent centered over the whole children block; unlike the block method,
                        ' NodeIndent does not enter here because firstindent already placed the
                        ' children.
                        totaloffset.Height += (maxup - node.Height) / 2
                    Else
                        totaloffset.Width += (maxwidth - node.Width) / 2
                    End If

                Case GoLayoutTreeAlignment.CenterChildren
                    ' shift this node depending upon the position of the children
                    If rowcount <= 0 Then
                        ' With a single row CenterChildren centers the parent over the span from
                        ' the first child node to the last child node. Here the start uses only
                        ' the first child's SubtreeOffset, not its position. Example: first offset
                        ' 10, last at X 200 with offset 30 and width 50, parent 60: 10 +
                        ' (280-10-60)/2 = 115.
                        Dim cntr As Integer = node.ChildrenCount
                        If vertical Then
                            Dim first As SizeF = node.Children(0).SubtreeOffset
                            Dim firstk As Single = first.Width
                            Dim last As PointF = node.Children((cntr - 1)).RelativePosition
                            Dim lastk As Single = last.X + node.Children((cntr - 1)).SubtreeOffset.Width + _
                                node.Children((cntr - 1)).Width
                            totaloffset.Width += firstk + ((lastk - firstk - node.Width) / 2)
                        Else
                            Dim first As SizeF = node.Children(0).SubtreeOffset
                            Dim firstk As Single = first.Height
                            Dim last As PointF = node.Children((cntr - 1)).RelativePosition
                            Dim lastk As Single = last.Y + node.Children((cntr - 1)).SubtreeOffset.Height + _
                                node.Children((cntr - 1)).Height
                            totaloffset.Height += firstk + ((lastk - firstk - node.Height) / 2)
                        End If
                    Else
                        ' With several rows CenterChildren falls back to centering over the whole
                        ' block.
                        If Not vertical Then
                            totaloffset.Height += (maxup - node.Height) / 2
                        Else
                            totaloffset.Width += (maxwidth - node.Width) / 2
                        End If
                    End If

                Case GoLayoutTreeAlignment.End
                    If Not vertical Then
                        ' End grows the extent by the indent and puts the parent at the far end of
                        ' the enlarged extent.
                        Dim down As Single = indent
                        maxup += down
                        totaloffset.Height += maxup - node.Height
                    Else
                        Dim down As Single = indent
                        maxwidth += down
                        totaloffset.Width += maxwidth - node.Width
                    End If

                ' Start needs no parent offset, since firstindent already indented the children.
                Case GoLayoutTreeAlignment.Start
                    ' nothing to do
                Case Else
                    Throw New InvalidOperationException("Unhandled Alignment value " & align.ToString())
            End Select

            ' now really set the relative positions of the children with respect to the parent
            Dim ci As GoLayoutTreeNode
            For Each ci In node.Children
                If vertical Then
                    ' Same conversion from block coordinates to parent-relative node positions as
                    ' in the block method.
                    ci.RelativePosition = New PointF(ci.RelativePosition.X + ci.SubtreeOffset.Width - totaloffset.Width, ci.RelativePosition.Y + (If(ang > 135, -ci.SubtreeSize.Height + ci.SubtreeOffset.Height - layerspace, node.Height + layerspace + ci.SubtreeOffset.Height)))
                Else
                    ci.RelativePosition = New PointF(ci.RelativePosition.X + (If(ang > 135, -ci.SubtreeSize.Width + ci.SubtreeOffset.Width - layerspace, node.Width + layerspace + ci.SubtreeOffset.Width)), ci.RelativePosition.Y + ci.SubtreeOffset.Height - totaloffset.Height)
                End If
            Next ci

            ' position the parent node
            If vertical Then
                ' A parent wider than its children defines the subtree width and sits at 0; unlike
                ' the block method the children are not re-aligned under it.
                If node.Width > maxwidth Then
                    maxwidth = node.Width
                    totaloffset.Width = 0
                End If

                If ang > 135 Then
                    totaloffset.Height += maxup + layerspace
                End If
                ' Subtree depth is block + spacing + parent, but never less than either part
                ' alone, which guards negative LayerSpacing.
                maxup = Math.Max(Math.Max(maxup, node.Height), maxup + node.Height + layerspace)
            Else
                ' not vertical
                If ang > 135 Then
                    totaloffset.Width += maxwidth + layerspace
                End If
                ' Horizontal counterpart: subtree width is parent + spacing + block, never less
                ' than either alone, and a taller parent takes over the height.
                maxwidth = Math.Max(Math.Max(maxwidth, node.Width), maxwidth + node.Width + layerspace)

                If node.Height > maxup Then
                    maxup = node.Height
                    totaloffset.Height = 0
                End If
            End If

            node.SubtreeOffset = totaloffset
            node.SubtreeSize = New SizeF(maxwidth, maxup)
        End Sub

        ''' <summary>
        ''' Computes how far the fringe bv, shifted by offset along X, is from the fringe av.
        ''' </summary>
        ''' <param name="av">The first fringe</param>
        ''' <param name="bv">The second fringe</param>
        ''' <param name="offset">The offset applied to bv</param>
        Private Shared Function FringeDistanceX(ByVal av As PointF(), ByVal bv As PointF(), ByVal offset As Single) As Single
            ' The large starting value is what the caller gets when nothing can be compared,
            ' including when either fringe is missing or has fewer than two points. Both fringes
            ' must be ordered by increasing Y.
            Dim d As Single = 9999999
            If av Is Nothing OrElse av.Length < 2 OrElse bv Is Nothing OrElse bv.Length < 2 Then
                Return d
            End If
            ' Walks both polylines together in increasing Y, like a merge, and keeps the smallest
            ' horizontal gap (bv shifted minus av) found where their Y ranges overlap; a negative
            ' result means bv at this offset overlaps av.
            Dim i As Integer = 0, j As Integer = 0
            While i < av.Length AndAlso j < bv.Length
                Dim lo As PointF = av(i)
                Dim ro As PointF = bv(j)
                ro.X += offset
                Dim upnext As PointF = lo
                If i + 1 < av.Length Then
                    upnext = av(i + 1)
                End If
                Dim lownext As PointF = ro
                If j + 1 < bv.Length Then
                    lownext = bv(j + 1)
                    lownext.X += offset
                End If
                Dim xd As Single = d
                ' At equal Y the gap is the plain X difference. Example: av point (100,0) and bv
                ' point (0,0) with offset 100 give a gap of 0.
                If lo.Y = ro.Y Then
                    xd = ro.X - lo.X
                ElseIf lo.Y > ro.Y AndAlso lo.Y < lownext.Y Then
                    xd = ro.X + ((lo.Y - ro.Y) / (lownext.Y - ro.Y)) * (lownext.X - ro.X) - lo.X
                ElseIf ro.Y > lo.Y AndAlso ro.Y < upnext.Y Then
                    xd = ro.X - (lo.X + ((ro.Y - lo.Y) / (upnext.Y - lo.Y)) * (upnext.X - lo.X))
                End If
                If xd < d Then
                    d = xd
                End If
                ' A polyline whose next point does not go further in Y (a horizontal step, or its
                ' last point) is advanced first; otherwise the one whose next Y comes sooner
                ' moves, and both move on a tie. The loop ends once either polyline is used up.
                If upnext.Y <= lo.Y Then
                    i += 1
                ElseIf lownext.Y <= ro.Y Then
                    j += 1
                Else
                    If upnext.Y <= lownext.Y Then
                        i += 1
                    End If
                    If lownext.Y <= upnext.Y Then
                        j += 1
                    End If
                End If
            End While
            Return d
        End Function

        ''' <summary>
        ''' Same walk with the axes swapped for horizontal layouts: fringes ordered by increasing X,
        ''' gap measured along Y, offset applied to bv's Y.
        ''' </summary>
        Private Shared Function FringeDistanceY(ByVal av As PointF(), ByVal bv As PointF(), ByVal offset As Single) As Single
            Dim d As Single = 9999999
            If av Is Nothing OrElse av.Length < 2 OrElse bv Is Nothing OrElse bv.Length < 2 Then
                Return d
            End If
            Dim i As Integer = 0, j As Integer = 0
            While i < av.Length AndAlso j < bv.Length
                Dim lo As PointF = av(i)
                Dim ro As PointF = bv(j)
                ro.Y += offset
                Dim upnext As PointF = lo
                If i + 1 < av.Length Then
                    upnext = av(i + 1)
                End If
                Dim lownext As PointF = ro
                If j + 1 < bv.Length Then
                    lownext = bv(j + 1)
                    lownext.Y += offset
                End If
                Dim xd As Single = d
                If lo.X = ro.X Then
                    xd = ro.Y - lo.Y
                ElseIf lo.X > ro.X AndAlso lo.X < lownext.X Then
                    xd = ro.Y + ((lo.X - ro.X) / (lownext.X - ro.X)) * (lownext.Y - ro.Y) - lo.Y
                ElseIf ro.X > lo.X AndAlso ro.X < upnext.X Then
                    xd = ro.Y - (lo.Y + ((ro.X - lo.X) / (upnext.X - lo.X)) * (upnext.Y - lo.Y))
                End If
                If xd < d Then
                    d = xd
                End If
                If upnext.X <= lo.X Then
                    i += 1
                ElseIf lownext.X <= ro.X Then
                    j += 1
                Else
                    If upnext.X <= lownext.X Then
                        i += 1
                    End If
                    If lownext.X <= upnext.X Then
                        j += 1
                    End If
                End If
            End While
            Return d
        End Function

        ''' <summary>
        ''' Builds the left outline of a row plus a child shifted by offset along X. The row's
        ''' outline av is kept wherever it covers a Y range; bv contributes only points above av's
        ''' first Y and below av's last Y. Returns Nothing when either input has fewer than two
        ''' points.
        ''' </summary>
        Private Function FringeUnionLeftX(ByVal av As PointF(), ByVal bv As PointF(), ByVal offset As Single) As PointF()
            If av Is Nothing OrElse av.Length < 2 OrElse bv Is Nothing OrElse bv.Length < 2 Then
                Return Nothing
            End If
            Dim a As PointF()
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim p As Integer = 0

            ' temporarily use shared arrays
            a = Me.AllocTempPointArray(av.Length + bv.Length)
            ' Child points that come before the row's outline in Y are taken first, shifted by the
            ' offset.
            While j < bv.Length AndAlso bv(j).Y < av(0).Y
                Dim ap As PointF = bv(j)
                ap.X += offset
                a(p) = ap
                p += 1
                j += 1
            End While
            ' add all elements of av
            While i < av.Length
                a(p) = av(i)
                p += 1
                i += 1
            End While
            Dim topy As Single = av((av.Length - 1)).Y
            ' skip the points of bv covered by av
            While j < bv.Length AndAlso bv(j).Y <= topy
                j += 1
            End While
            ' add all elements that follow the last point of av
            While j < bv.Length AndAlso bv(j).Y > topy
                Dim ap As PointF = bv(j)
                ap.X += offset
                a(p) = ap
                p += 1
                j += 1
            End While

            ' The result is a pool array of exactly the points used; the oversized scratch array
            ' goes back to the pool.
            Dim r As PointF() = Me.AllocTempPointArray(p)
            Array.Copy(a, 0, r, 0, p)
            Me.FreeTempPointArray(a)
            Return r
        End Function

        ''' <summary>
        ''' Horizontal counterpart for the top outline: ordered by X, the row's outline kept where
        ''' it covers, the child's points shifted along Y.
        ''' </summary>
        Private Function FringeUnionLeftY(ByVal av As PointF(), ByVal bv As PointF(), ByVal offset As Single) As PointF()
            If av Is Nothing OrElse av.Length < 2 OrElse bv Is Nothing OrElse bv.Length < 2 Then
                Return Nothing
            End If
            Dim a As PointF()
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim p As Integer = 0

            ' temporarily use shared arrays
            a = Me.AllocTempPointArray(av.Length + bv.Length)
            While j < bv.Length AndAlso bv(j).X < av(0).X
                Dim ap As PointF = bv(j)
                ap.Y += offset
                a(p) = ap
                p += 1
                j += 1
            End While
            ' add all elements of av
            While i < av.Length
                a(p) = av(i)
                p += 1
                i += 1
            End While
            Dim bottomy As Single = av((av.Length - 1)).X
            ' skip the points of bv covered by av
            While j < bv.Length AndAlso bv(j).X <= bottomy
                j += 1
            End While

            ' add the remainder of bv
            While j < bv.Length AndAlso bv(j).X > bottomy
                Dim ap As PointF = bv(j)
                ap.Y += offset
                a(p) = ap
                p += 1
                j += 1
            End While

            Dim r As PointF() = Me.AllocTempPointArray(p)
            Array.Copy(a, 0, r, 0, p)
            Me.FreeTempPointArray(a)
            Return r
        End Function

        ''' <summary>
        ''' Builds the right outline of a row plus a child shifted by offset: the child, being
        ''' further right, wins wherever it covers a Y range, and the row's points are kept only
        ''' above or below it. Example: av (100,0),(100,50), bv (40,0),(40,80) with offset 120 give
        ''' (160,0),(160,80).
        ''' </summary>
        Private Function FringeUnionRightX(ByVal av As PointF(), ByVal bv As PointF(), ByVal offset As Single) As PointF()
            If av Is Nothing OrElse av.Length < 2 OrElse bv Is Nothing OrElse bv.Length < 2 Then
                Return Nothing
            End If
            Dim a As PointF()
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim p As Integer = 0

            ' temporarily use shared arrays
            a = Me.AllocTempPointArray(av.Length + bv.Length)
            While i < av.Length AndAlso av(i).Y < bv(0).Y
                a(p) = av(i)
                p += 1
                i += 1
            End While
            ' add all elements of bv
            While j < bv.Length
                Dim ap As PointF = bv(j)
                ap.X += offset
                a(p) = ap
                p += 1
                j += 1
            End While
            Dim topy As Single = bv((bv.Length - 1)).Y
            ' skip the points of av covered by bv
            While i < av.Length AndAlso av(i).Y <= topy
                i += 1
            End While
            ' add all elements that follow the last point of bv
            While i < av.Length AndAlso av(i).Y > topy
                a(p) = av(i)
                p += 1
                i += 1
            End While

            Dim r As PointF() = Me.AllocTempPointArray(p)
            Array.Copy(a, 0, r, 0, p)
            Me.FreeTempPointArray(a)
            Return r
        End Function

        ''' <summary>
        ''' Horizontal counterpart for the bottom outline: ordered by X, the child's points shifted
        ''' along Y win where they cover.
        ''' </summary>
        Private Function FringeUnionRightY(ByVal av As PointF(), ByVal bv As PointF(), ByVal offset As Single) As PointF()
            If av Is Nothing OrElse av.Length < 2 OrElse bv Is Nothing OrElse bv.Length < 2 Then
                Return Nothing
            End If
            Dim a As PointF()
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim p As Integer = 0

            ' temporarily use shared arrays
            a = Me.AllocTempPointArray(av.Length + bv.Length)
            While i < av.Length AndAlso av(i).X < bv(0).X
                a(p) = av(i)
                p += 1
                i += 1
            End While

            ' add all elements of bv
            While j < bv.Length
                Dim ap As PointF = bv(j)
                ap.Y += offset
                a(p) = ap
                p += 1
                j += 1
            End While
            Dim bottomy As Single = bv((bv.Length - 1)).X
            ' skip the points of av covered by bv
            While i < av.Length AndAlso av(i).X <= bottomy
                i += 1
            End While

            ' add all elements that follow the last point of bv
            While i < av.Length AndAlso av(i).X > bottomy
                a(p) = av(i)
                p += 1
                i += 1
            End While

            Dim r As PointF() = Me.AllocTempPointArray(p)
            Array.Copy(a, 0, r, 0, p)
            Me.FreeTempPointArray(a)
            Return r
        End Function

        Private Sub InitializeAll()
            Dim n As GoObject
            ' Each root's tree is initialized from the root down; roots not found in the network
            ' are passed as Nothing and skipped.
            For Each n In Me.Roots
                InitializeTree(Network.FindNode(n))
            Next n
        End Sub

        Private Sub InitializeTree(ByVal n As GoLayoutTreeNode)
            If n Is Nothing Then
                Return
            End If
            ' A node copies its inherited values before its children are visited, so under the
            ' default style a child inherits values its parent already received.
            InitializeTreeNodeValues(n)
            Dim cnt As Integer = 0
            Dim maxCHildrenCount As Integer = n.ChildrenCount
            Dim maxGenerationCount As Integer = 0
            Dim child As GoLayoutTreeNode
            For Each child In n.Children
                InitializeTree(child)
                ' DescendentCount counts every node below, e.g. two children with one child each
                ' give 4. MaxChildrenCount is the largest child count anywhere in the subtree.
                cnt += child.DescendentCount + 1
                maxCHildrenCount = Math.Max(maxCHildrenCount, child.MaxChildrenCount)
                maxGenerationCount = Math.Max(maxGenerationCount, child.MaxGenerationCount)
            Next child
            n.DescendentCount = cnt
            n.MaxChildrenCount = maxCHildrenCount
            ' Leaves get generation 0, a node whose children are all leaves gets 1, and each
            ' further level adds 1; the block and none layouts test for 1 when deciding on
            ' RowIndent.
            n.MaxGenerationCount = If(maxCHildrenCount > 0, maxGenerationCount + 1, 0)
        End Sub

        Protected Overridable Sub InitializeTreeNodeValues(ByVal n As GoLayoutTreeNode)
            ' The node Style selects through Mom, which is a parent, grandparent or one of the
            ' defaults nodes, supplies the inherited values.
            Dim m As GoLayoutTreeNode = Me.Mom(n)

            ' Inherit the values from the mom node.
            n.CopyInheritedPropertiesFrom(m)

            n.Initialized = True
        End Sub

        ''' <summary>
        ''' True when a is b's parent or any node above it, found by walking b's Parent chain; a
        ''' node is not its own ancestor, and a Nothing b gives False.
        ''' </summary>
        Private Function IsAncestor(ByVal a As GoLayoutTreeNode, ByVal b As GoLayoutTreeNode) As Boolean
            If b Is Nothing Then
                Return False
            End If
            Dim p As GoLayoutTreeNode = b.Parent
            If p Is a Then
                Return True
            End If
            Return IsAncestor(a, p)
        End Function

        ''' <summary>
        ''' Lays out all of the trees.
        ''' </summary>
        ''' <remarks>
        ''' This method iterates through each root node calling
        ''' LayoutTree to relatively position each node in each tree.
        ''' </remarks>
        Private Sub LayoutAll()
            Dim n As GoObject
            For Each n In Me.Roots
                ' Each tree gets its relative layout; SubtreeSize and SubtreeOffset of each root
                ' are what ArrangeTrees reads next.
                Me.LayoutTree(Network.FindNode(n))
            Next n
        End Sub

        ''' <summary>
        ''' Merges adjacent subtrees, resulting in a relative offset.
        ''' </summary>
        ''' <param name="parent">The parent node</param>
        ''' <param name="child">The child node</param>
        ''' <param name="lfringe">The left fringe so far.  On return, the left fringe of the combined subtree.</param>
        ''' <param name="rfringe">The right fringe so far.  On return, the right fringe of the combined subtree.</param>
        ''' <param name="lsize">The size so far.  On return, the size of the combined subtree.</param>
        Private Function MergeFringes(ByVal parent As GoLayoutTreeNode, ByVal child As GoLayoutTreeNode, ByRef lfringe As PointF(), ByRef rfringe As PointF(), ByRef lsize As SizeF) As Single
            ' Example: row 100x50, child 40x80, NodeSpacing 20, rectangular fringes. The distance
            ' with the child placed at X 100 is 0, so u = 100 - 0 + 20 = 120; the new size is
            ' 160x80 and the child's subtree starts at X 120. Where the row's outline has a gap,
            ' the distance is positive and the child moves left into it.
            Dim ang As Single = OrthoAngle(parent)
            Dim vertical As Boolean = ang = 90 OrElse ang = 270
            Dim spacing As Single = parent.NodeSpacing
            Dim plf As PointF() = lfringe
            Dim prf As PointF() = rfringe
            Dim psize As SizeF = lsize
            Dim clf As PointF() = child.LeftFringe
            Dim crf As PointF() = child.RightFringe
            Dim csize As SizeF = child.SubtreeSize
            ' The combined breadth across the layer is the larger of the row's and the child's.
            Dim bothmaxbreadth As Single = If(vertical, Math.Max(psize.Height, csize.Height), Math.Max(psize.Width, csize.Width))
            ' A child with no fringes (a leaf) or with fringes in another orientation gets
            ' rectangular fringes from its SubtreeSize, taken from the pool like the rest.
            If clf Is Nothing OrElse ang <> OrthoAngle(child) Then
                ' temporarily use shared arrays
                clf = Me.AllocTempPointArray(2)
                crf = Me.AllocTempPointArray(2)
                If vertical Then
                    clf(0) = New PointF(0, 0)
                    clf(1) = New PointF(0, csize.Height)
                    crf(0) = New PointF(csize.Width, 0)
                    crf(1) = New PointF(crf(0).X, clf(1).Y)
                Else
                    clf(0) = New PointF(0, 0)
                    clf(1) = New PointF(csize.Width, 0)
                    crf(0) = New PointF(0, csize.Height)
                    crf(1) = New PointF(clf(1).X, crf(0).Y)
                End If
            End If
            Dim d As Single
            Dim u As Single
            If vertical Then
                d = psize.Width
                ' The child is first placed just past the row's box at d; subtracting the smallest
                ' gap between the row's right outline and the child's left outline pulls it back
                ' until they touch.
                u = d - FringeDistanceX(prf, clf, d)
                u += spacing
                lfringe = FringeUnionLeftX(plf, clf, u)
                rfringe = FringeUnionRightX(prf, crf, u)
                ' A negative u, where the child pokes out left of the row's start, does not shrink
                ' the width below the child's own width.
                lsize = New SizeF(Math.Max(0, u) + csize.Width, bothmaxbreadth)
                ' All four input arrays go back to the pool, including the arrays the child
                ' references through its fringe fields; lfringe and rfringe now refer to fresh
                ' pool arrays from the unions.
                Me.FreeTempPointArray(plf)
                Me.FreeTempPointArray(clf)
                Me.FreeTempPointArray(prf)
                Me.FreeTempPointArray(crf)
                Return u
            Else
                ' not vertical
                d = psize.Height
                ' Horizontal counterpart: the child is placed below the row's box, pulled back by
                ' the smallest vertical gap, then pushed down by NodeSpacing.
                u = d - FringeDistanceY(prf, clf, d)
                u += spacing
                lfringe = FringeUnionLeftY(plf, clf, u)
                rfringe = FringeUnionRightY(prf, crf, u)
                lsize = New SizeF(bothmaxbreadth, Math.Max(0, u) + csize.Height)
                Me.FreeTempPointArray(plf)
                Me.FreeTempPointArray(clf)
                Me.FreeTempPointArray(prf)
                Me.FreeTempPointArray(crf)
                Return u
            End If
        End Function

        ''' <summary>
        ''' Gets the node whose properties a node inherits, depending on the Style.
        ''' </summary>
        ''' <param name="n">The node to get the inherited-from node for.</param>
        ''' <returns>The parent, grandparent, AlternateDefaults or RootDefaults.
        ''' </returns>
        Friend Function Mom(ByVal n As GoLayoutTreeNode) As GoLayoutTreeNode
            Select Case Me.Style
                Case GoLayoutTreeStyle.LastParents
                    ' LastParents: a non-root node whose children are all leaves inherits
                    ' AlternateDefaults; any other node falls through to the default rule after
                    ' the Select.
                    Dim lastchildren As Boolean = True
                    ' if this is at the last level of parents, use the alternate defaults

                    If n.ChildrenCount <> 0 Then
                        Dim c As GoLayoutTreeNode
                        For Each c In n.Children
                            If c.ChildrenCount > 0 Then
                                lastchildren = False
                                Exit For
                            End If
                        Next c
                    Else
                        ' A leaf is never a last parent, so it inherits from its parent.
                        lastchildren = False
                    End If
                    If lastchildren AndAlso n.Parent IsNot Nothing Then
                        Return Me.AlternateDefaults
                    End If
                Case GoLayoutTreeStyle.Alternating
                    ' Alternating: a node inherits from its grandparent, a root's children from
                    ' AlternateDefaults and roots from RootDefaults, so levels alternate between
                    ' the two defaults. Example: level 2 copies level 0, which copied
                    ' RootDefaults.
                    If n.Parent IsNot Nothing Then
                        If n.Parent.Parent IsNot Nothing Then
                            Return n.Parent.Parent
                        End If
                        Return Me.AlternateDefaults
                    End If
                    Return Me.RootDefaults
            End Select
            ' Default rule for every other style: parent, or RootDefaults for a root.
            If n.Parent IsNot Nothing Then
                Return n.Parent
            End If
            Return Me.RootDefaults
        End Function

        ''' <summary>
        ''' Performs a layout of the nodes and links specified by the
        ''' GoLayout.Document property.
        ''' </summary>
        ''' <remarks>
        ''' The stages are: create the trees, initialize each node's values,
        ''' assign node values, sort the children, add the comments, lay out each tree,
        ''' arrange the trees, and finally move the nodes and links.
        ''' </remarks>
        Public Overrides Sub PerformLayout()
            ' A layout needs a document, because the network is built from it and the changes are
            ' raised on it.
            If Me.Document Is Nothing Then
                Throw New InvalidOperationException("Must set the Document property to non-null")
            End If

            ' Create the network if not already provided, and then add
            ' all links and nodes.
            If Me.Network Is Nothing Then
                Me.Network = CreateNetwork()
                Me.Network.Layout = Me
                Me.Network.AddNodesAndLinksFromCollection(Me.Document, True)
            End If

            Me.RaiseProgress(0)
            ' Now organize into multiple trees.  The elements of Roots are also
            ' populated by CreateTrees.
            Me.CreateTrees()
            Me.RaiseProgress(0.1F)
            Me.InitializeAll()
            Me.RaiseProgress(0.15F)
            Me.AssignAll()
            Me.RaiseProgress(0.2F)
            Me.SortAll()
            Me.RaiseProgress(0.3F)
            Me.AnnotateAll()
            Me.RaiseProgress(0.4F)
            ' Assign relative positions, including the room needed for comments
            Me.LayoutAll()
            Me.RaiseProgress(0.6F)
            ' Arranging trees relies on relative positions (SubtreeSize) and
            ' assigns absolute positions to all nodes.
            Me.ArrangeTrees()
            Me.RaiseProgress(0.7F)
            ' Positions are only written to the document here; everything before works on layout
            ' nodes.
            Me.LayoutNodesAndLinks()
            Me.RaiseProgress(1)
        End Sub

        ''' <summary>
        ''' Stores p on each link that joins n to its parent along Path; with several parallel links
        ''' from the parent, every one gets the same point.
        ''' </summary>
        Private Sub RecordMidPoints(ByVal n As GoLayoutTreeNode, ByVal p As PointF)
            Dim parentNode As GoLayoutTreeNode = n.Parent
            Select Case Me.Path
                Case GoLayoutTreePath.Destination
                    Dim l As GoLayoutTreeLink
                    ' Destination: links arriving at n from its parent.
                    For Each l In n.SourceLinks
                        If l.FromNode Is parentNode Then
                            l.RelativePoint = p
                        End If
                    Next l
                Case GoLayoutTreePath.Source
                    Dim l As GoLayoutTreeLink
                    ' Source: links leaving n toward its parent.
                    For Each l In n.DestinationLinks
                        If l.ToNode Is parentNode Then
                            l.RelativePoint = p
                        End If
                    Next l
                Case Else
                    Throw New InvalidOperationException("Unhandled Path value " & Me.Path.ToString())
            End Select
        End Sub

        ''' <summary>
        ''' Rebuilds the parent's Children without any occurrence of c, counted first so duplicates
        ''' are all removed. Example: [a, c, b, c] becomes [a, b]. No change when c is absent or
        ''' either argument is Nothing.
        ''' </summary>
        Private Sub RemoveChild(ByVal p As GoLayoutTreeNode, ByVal c As GoLayoutTreeNode)
            If p IsNot Nothing AndAlso c IsNot Nothing Then
                Dim arr As GoLayoutTreeNode() = p.Children
                Dim count As Integer = 0
                For i As Integer = 0 To arr.Length - 1
                    If arr(i) Is c Then
                        count += 1
                    End If
                Next i
                If count > 0 Then
                    Dim newarr As GoLayoutTreeNode() = New GoLayoutTreeNode(arr.Length - count - 1) {}
                    Dim k As Integer = 0
                    For i As Integer = 0 To arr.Length - 1
                        If arr(i) IsNot c Then
                            newarr(k) = arr(i)
                            k += 1
                        End If
                    Next i
                    p.Children = newarr
                End If
            End If
        End Sub

        Private Sub AnnotateAll()
            Dim n As GoLayoutTreeNode
            ' Comments are collected for every node in the network, not only for nodes reached
            ' from a root.
            For Each n In Me.Network.Nodes
                Me.AddComments(n)
            Next n
        End Sub

        Private Sub AssignAll()
            Dim n As GoObject
            ' Visits each tree from the root down, so an overriding hook sees a parent before its
            ' children.
            For Each n In Me.Roots
                Dim r As GoLayoutTreeNode = Me.Network.FindNode(n)
                Me.AssignTree(r)
            Next n
        End Sub

        Private Sub AssignTree(ByVal n As GoLayoutTreeNode)
            If n Is Nothing Then
                Return
            End If
            Me.AssignTreeNodeValues(n)
            Dim c As GoLayoutTreeNode
            For Each c In n.Children
                Me.AssignTree(c)
            Next c
        End Sub

        ''' <summary>
        ''' Chooses a root when no node is without sources (or destinations).
        ''' </summary>
        ''' <remarks>
        ''' Choose the first node with the fewest links along the path.
        ''' </remarks>
        Private Sub ChooseRoot()
            ' Picks the node with the fewest incoming links (Destination) or outgoing links
            ' (Source); the strict comparison keeps the first such node on ties. This runs when
            ' every node has such a link, as in a cycle, and adds nothing for an empty network.
            Dim min As Integer = 999999
            Dim r As GoLayoutTreeNode = Nothing
            Dim n As GoLayoutTreeNode
            For Each n In Me.Network.Nodes
                Select Case Me.Path
                    Case GoLayoutTreePath.Destination
                        If n.SourceLinksCount < min Then
                            min = n.SourceLinksCount
                            r = n
                        End If
                        Exit Select

                    Case GoLayoutTreePath.Source
                        If n.DestinationLinksCount < min Then
                            min = n.DestinationLinksCount
                            r = n
                        End If
                        Exit Select

                    Case Else
                        Throw New InvalidOperationException("Unhandled Path value " & Me.Path.ToString())
                End Select
            Next n
            If r IsNot Nothing Then
                ' choose this node as a root
                Me.Roots.Add(r.GoObject)
            End If
        End Sub

        ''' <summary>
        ''' Overridable so a subclass can supply its own network type; PerformLayout calls it only
        ''' when no network exists.
        ''' </summary>
        Public Overridable Function CreateNetwork() As GoLayoutTreeNetwork
            Return New GoLayoutTreeNetwork()
        End Function

        ''' <summary>
        ''' Organize the Network into separate trees.
        ''' </summary>
        ''' <remarks>
        ''' CreateTrees resets each node's Initialized, Level, Parent and Children,
        ''' makes sure there are Roots, and then walks the tree from each root
        ''' to fill in the children of each node.
        ''' </remarks>
        Protected Overridable Sub CreateTrees()
            ' delete all links connecting a node to itself, since they don't affect the tree
            Me.Network.DeleteSelfLinks()
            ' Per-node tree state is reset so a rerun on a reused network starts from scratch.
            Dim r As GoLayoutTreeNode
            Dim i As GoLayoutTreeNode
            For Each i In Me.Network.Nodes
                i.Initialized = False
                i.Level = 0
                i.Parent = Nothing
                i.Children = GoLayoutTreeNode.NoChildren ' empty array
            Next i
            Dim n As GoObject
            ' get a copy because we're deleting objects from our Roots while enumerating
            For Each n In Me.Roots.CopyArray()
                If Me.Network.FindNode(n) Is Nothing Then
                    ' not there anymore
                    Me.Roots.Remove(n)
                End If
            Next n
            ' Only an empty Roots triggers FindRoots, so roots set by the caller are kept as
            ' given.
            If Me.Roots.IsEmpty Then
                ' no root node specified, need to find an acceptable set of Roots
                Me.FindRoots()
            End If
            ' Create a separate tree for each root object.
            For Each n In Me.Roots.CopyArray()
                r = Me.Network.FindNode(n)
                If r IsNot Nothing AndAlso Not r.Initialized Then
                    r.Initialized = True
                    Me.WalkTree(r)
                End If
            Next n
        End Sub

        ''' <summary>
        ''' FindRoots provides a default way of populating Roots.
        ''' It's called when there are no roots specified before layout.
        ''' </summary>
        Protected Overridable Sub FindRoots()
            ' populate Roots with all nodes that have no sources/destinations
            For Each n As GoLayoutTreeNode In Me.Network.Nodes
                ' A node with no incoming links (Destination) or no outgoing links (Source)
                ' becomes a root, in network order.
                Select Case Me.Path
                    Case GoLayoutTreePath.Destination
                        ' to be a root the node must have no source links
                        If n.SourceLinksCount = 0 Then
                            Roots.Add(n.GoObject)
                        End If
                        Exit Select

                    Case GoLayoutTreePath.Source
                        ' to be a root the node must have no destination links
                        If n.DestinationLinksCount = 0 Then
                            Roots.Add(n.GoObject)
                        End If
                        Exit Select

                    Case Else
                        Throw New InvalidOperationException("Unhandled Path value " & Me.Path.ToString())
                End Select
            Next
            ' If every node has such a link, a single root is chosen instead.
            If Roots.IsEmpty Then
                ChooseRoot()
            End If
        End Sub

        Protected Overrides Sub RemoveNetwork()
            ' The network's back-reference is cleared first; setting Network to Nothing then also
            ' clears Roots.
            If Me.Network IsNot Nothing Then
                Me.Network.Layout = Nothing
            End If
            Me.Network = Nothing
        End Sub

        Protected Overridable Sub SetPortSpots(ByVal n As GoLayoutTreeNode)
            ' Spots are only set on ports of nodes that have exactly one port. The spot code
            ' follows the orthogonal angle unless PortSpot or ChildPortSpot is nonzero; at each
            ' angle the child's code is the parent's code at the opposite angle, e.g. the child at
            ' 0 gets what the parent gets at 180.
            Dim ang As Single = OrthoAngle(n)
            ' Destination: links leave the parent, so FromPort is on the parent and ToPort on the
            ' child. Both ends are set from this node's settings, including the child's spot from
            ' ChildPortSpot.
            If Me.Path = GoLayoutTreePath.Destination Then
                ' look at all outgoing links
                Dim t As GoLayoutTreeLink
                For Each t In n.DestinationLinks
                    Dim link As IGoLink = TryCast(t.GoObject, IGoLink)
                    If link IsNot Nothing Then
                        ' if desired, set the port spots of the parent node
                        If n.SetsPortSpot Then
                            Dim port As GoPort = TryCast(link.FromPort, GoPort)
                            If port IsNot Nothing Then
                                Dim node As GoNode = TryCast(port.Node, GoNode)
                                If node IsNot Nothing Then
                                    Dim pp As GoNodePortEnumerator = node.Ports

                                    If pp.Count = 1 Then
                                        If n.PortSpot = 0 Then
                                            ' ang comes from OrthoAngle, so it is 0, 90, 180 or
                                            ' 270 and Case Else stands for 270.
                                            Select Case Convert.ToInt32(ang)
                                                Case 0
                                                    port.FromSpot = 64
                                                    Exit Select

                                                Case 90
                                                    port.FromSpot = 128
                                                    Exit Select

                                                Case 180
                                                    port.FromSpot = 256
                                                    Exit Select

                                                Case Else
                                                    port.FromSpot = 32
                                                    Exit Select
                                            End Select
                                        Else
                                            port.FromSpot = n.PortSpot
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' if desired, set the port spots of the child node
                        If n.SetsChildPortSpot Then
                            Dim port As GoPort = TryCast(link.ToPort, GoPort)
                            If port IsNot Nothing Then
                                Dim node As GoNode = TryCast(port.Node, GoNode)
                                If node IsNot Nothing Then
                                    Dim pp As GoNodePortEnumerator = node.Ports

                                    If pp.Count = 1 Then
                                        If n.ChildPortSpot = 0 Then
                                            Select Case Convert.ToInt32(ang)
                                                Case 0
                                                    port.ToSpot = 256
                                                    Exit Select

                                                Case 90
                                                    port.ToSpot = 32
                                                    Exit Select

                                                Case 180
                                                    port.ToSpot = 64
                                                    Exit Select

                                                Case Else
                                                    port.ToSpot = 128
                                                    Exit Select
                                            End Select
                                        Else
                                            port.ToSpot = n.ChildPortSpot
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next t
            Else
                ' look at all incoming links
                Dim t As GoLayoutTreeLink
                ' Source: links arrive at the parent, so ToPort is on the parent and FromPort on
                ' the child.
                For Each t In n.SourceLinks

                    Dim link2 As IGoLink = TryCast(t.GoObject, IGoLink)
                    If link2 IsNot Nothing Then
                        ' if desired, set the port spots of the parent node
                        If n.SetsPortSpot Then
                            Dim port2 As GoPort = TryCast(link2.ToPort, GoPort)
                            If port2 IsNot Nothing Then
                                Dim node As GoNode = TryCast(port2.Node, GoNode)
                                If node IsNot Nothing Then
                                    Dim pp As GoNodePortEnumerator = node.Ports

                                    If pp.Count = 1 Then
                                        If n.PortSpot = 0 Then
                                            Select Case Convert.ToInt32(ang)
                                                Case 0
                                                    port2.ToSpot = 64
                                                    Exit Select

                                                Case 90
                                                    port2.ToSpot = 128
                                                    Exit Select

                                                Case 180
                                                    port2.ToSpot = 256
                                                    Exit Select

                                                Case Else
                                                    port2.ToSpot = 32
                                                    Exit Select
                                            End Select
                                        Else
                                            port2.ToSpot = n.PortSpot
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' if desired, set the port spots of the child node
                        If n.SetsChildPortSpot Then

                            Dim port2 As GoPort = TryCast(link2.FromPort, GoPort)
                            If port2 IsNot Nothing Then
                                Dim node As GoNode = TryCast(port2.Node, GoNode)
                                If node IsNot Nothing Then
                                    Dim pp As GoNodePortEnumerator = node.Ports

                                    If pp.Count = 1 Then
                                        If n.ChildPortSpot = 0 Then
                                            Select Case Convert.ToInt32(ang)
                                                Case 0
                                                    port2.FromSpot = 256
                                                    Exit Select

                                                Case 90
                                                    port2.FromSpot = 32
                                                    Exit Select

                                                Case 180
                                                    port2.FromSpot = 64
                                                    Exit Select

                                                Case Else
                                                    port2.FromSpot = 128
                                                    Exit Select
                                            End Select
                                        Else
                                            port2.FromSpot = n.ChildPortSpot
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next t
            End If
        End Sub

        Private Sub SetPortSpotsAll()
            Dim n As GoObject
            ' Only nodes reached from a root get port spots.
            For Each n In Me.Roots
                Dim r As GoLayoutTreeNode = Me.Network.FindNode(n)
                Me.SetPortSpotsTree(r)
            Next n
        End Sub

        Private Sub SetPortSpotsTree(ByVal n As GoLayoutTreeNode)
            If n Is Nothing Then
                Return
            End If
            Me.SetPortSpots(n)
            Dim c As GoLayoutTreeNode
            For Each c In n.Children
                Me.SetPortSpotsTree(c)
            Next c
        End Sub

        ''' <summary>
        ''' PointF is a structure, so each point is copied, changed and written back to change the
        ''' array in place.
        ''' </summary>
        Private Shared Sub ShiftFringe(ByVal fringe As PointF(), ByVal offset As SizeF)
            For i As Integer = 0 To fringe.Length - 1
                Dim p As PointF = fringe(i)
                p.X += offset.Width
                p.Y += offset.Height
                fringe(i) = p
            Next i
        End Sub

        ''' <summary>
        ''' Shifts the children from index first to last inclusive; nothing happens for a zero
        ''' offset or when first is greater than last.
        ''' </summary>
        Private Sub ShiftRelPos(ByVal n As GoLayoutTreeNode, ByVal off As SizeF, ByVal first As Integer, ByVal last As Integer)
            If off.Width = 0 AndAlso off.Height = 0 Then
                Return
            End If
            Dim a As GoLayoutTreeNode() = n.Children
            Dim i As Integer = first
            While i <= last
                Dim r As GoLayoutTreeNode = a(i)
                Dim p As PointF = r.RelativePosition
                p.X += off.Width
                p.Y += off.Height
                r.RelativePosition = p
                i += 1
            End While
        End Sub

        Private Sub ShiftRelPosAlign(ByVal n As GoLayoutTreeNode, ByVal align As GoLayoutTreeAlignment, ByVal off As SizeF, ByVal first As Integer, ByVal last As Integer)
            ' Shifts by the alignment's share of off, so Start alignment leaves the children where
            ' they are.
            Dim aoff As SizeF = AlignOffset(align, off)

            Me.ShiftRelPos(n, aoff, first, last)
        End Sub

        Private Sub SortAll()
            Dim n As GoObject
            For Each n In Me.Roots
                Dim r As GoLayoutTreeNode = Me.Network.FindNode(n)
                Me.SortTree(r)
            Next n
        End Sub

        ''' <summary>
        ''' Children are sorted before their subtrees are visited, from the root down.
        ''' </summary>
        Private Sub SortTree(ByVal n As GoLayoutTreeNode)
            If n Is Nothing Then
                Return
            End If
            Me.SortTreeNodeChildren(n)
            Dim c As GoLayoutTreeNode
            For Each c In n.Children
                Me.SortTree(c)
            Next c
        End Sub

        ''' <summary>
        ''' Sorts n.Children in place with the layout's Comparer (from RootDefaults), so that
        ''' comparer must accept layout nodes. Array.Sort is not stable, and Descending reverses the
        ''' ascending result, which also reverses the order of equal elements.
        ''' </summary>
        Protected Overridable Sub SortTreeNodeChildren(ByVal n As GoLayoutTreeNode)
            Select Case n.Sorting
                Case GoLayoutTreeSorting.Forwards
                    Exit Select

                Case GoLayoutTreeSorting.Reverse
                    Array.Reverse(n.Children, 0, n.Children.Length)
                    Exit Select

                Case GoLayoutTreeSorting.Ascending
                    Array.Sort(n.Children, 0, n.Children.Length, Me.Comparer)
                    Exit Select

                Case GoLayoutTreeSorting.Descending
                    Array.Sort(n.Children, 0, n.Children.Length, Me.Comparer)
                    Array.Reverse(n.Children, 0, n.Children.Length)
                    Exit Select

                Case Else
                    Throw New InvalidOperationException("Unhandled Sorting value " & n.Sorting.ToString())
            End Select
        End Sub

        ''' <summary>
        ''' A node not yet claimed is always accepted. A claimed node is rejected if it is an
        ''' ancestor of n (a cycle) or already deeper than n; otherwise it is detached from its
        ''' current parent and re-parented under n. Example: c at level 1 and n at level 2 move c to
        ''' level 3.
        ''' </summary>
        Private Function WalkOK(ByVal n As GoLayoutTreeNode, ByVal c As GoLayoutTreeNode) As Boolean
            If c.Initialized Then
                If IsAncestor(c, n) Then
                    Return False
                End If
                If c.Level > n.Level Then
                    Return False
                End If
                RemoveChild(c.Parent, c)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Builds n.Children from the nodes on the far end of n's links along Path, filtered by
        ''' WalkOK. If nothing is accepted, the Children set earlier stay unchanged.
        ''' </summary>
        Protected Overridable Sub WalkTree(ByVal n As GoLayoutTreeNode)
            If n Is Nothing Then
                Return
            End If
            Select Case Me.Path
                Case GoLayoutTreePath.Destination
                    If n.DestinationLinksCount > 0 Then
                        Dim list As New GoLayoutTreeNetwork.NodeArrayList()
                        Dim d As GoLayoutTreeNode
                        For Each d In n.Destinations
                            If WalkOK(n, d) Then
                                list.Add(d)
                            End If
                        Next d
                        If list.Count > 0 Then
                            n.Children = list.ToArray()
                        End If
                    End If
                Case GoLayoutTreePath.Source
                    If n.SourceLinksCount > 0 Then
                        Dim list As New GoLayoutTreeNetwork.NodeArrayList()
                        Dim s As GoLayoutTreeNode
                        For Each s In n.Sources
                            If WalkOK(n, s) Then
                                list.Add(s)
                            End If
                        Next s
                        If list.Count > 0 Then
                            n.Children = list.ToArray()
                        End If
                    End If
                Case Else
                    Throw New InvalidOperationException("Unhandled Path value " & Me.Path.ToString())
            End Select
            Dim c As GoLayoutTreeNode
            ' Every child is claimed (Initialized, Level, Parent) and removed from Roots before
            ' any child is recursed into, so a root reachable from another root becomes part of
            ' that tree.
            For Each c In n.Children
                c.Initialized = True
                c.Level = n.Level + 1
                c.Parent = n
                Roots.Remove(c.GoObject)
            Next c
            For Each c In n.Children
                WalkTree(c)
            Next c
        End Sub

        <DefaultValue(1)> _
        Public Property Alignment() As GoLayoutTreeAlignment
            Get
                ' Like most properties below, Alignment is stored on RootDefaults, which the roots
                ' inherit from during InitializeAll; a change takes effect at the next
                ' PerformLayout.
                Return Me.RootDefaults.Alignment
            End Get
            Set(ByVal value As GoLayoutTreeAlignment)
                Me.RootDefaults.Alignment = value
            End Set
        End Property
        Public ReadOnly Property AlternateDefaults() As GoLayoutTreeNode
            Get
                Return myAlternateDefaults
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the direction, in degrees, in which the trees grow.
        ''' </summary>
        <DefaultValue(0.0F)> _
        Public Property Angle() As Single
            Get
                ' The layout rounds the angle through OrthoAngle: 0 puts children right of the
                ' parent, 90 below it in increasing Y, 180 to the left and 270 above. Comment
                ' placement tests for exactly 90 and 270.
                Return Me.RootDefaults.Angle
            End Get
            Set(ByVal value As Single)
                Me.RootDefaults.Angle = value
            End Set
        End Property
        ''' <summary>
        ''' Arrangement specifies how the trees are to be laid out relative to each other.
        ''' </summary>
        ''' <remarks>
        ''' Possible values are Vertical, Horizontal, and FixedRoots.
        ''' </remarks>
        <DefaultValue(0)> _
        Public Property Arrangement() As GoLayoutTreeArrangement
            Get
                ' Read by ArrangeTrees to decide how the separate trees are placed relative to
                ' each other.
                Return myArrangement
            End Get
            Set(ByVal value As GoLayoutTreeArrangement)
                myArrangement = value
            End Set
        End Property
        ''' <summary>
        ''' ArrangementOrigin specifies where the first tree is placed.
        ''' </summary>
        ''' <remarks>
        ''' This property has no effect when Arrangement is set to FixedRoots.
        ''' </remarks>
        Public Property ArrangementOrigin() As PointF
            Get
                Return myArrangementOrigin
            End Get
            Set(ByVal value As PointF)
                myArrangementOrigin = value
            End Set
        End Property
        ''' <summary>
        ''' ArrangementSpacing specifies the spacing between trees.
        ''' </summary>
        Public Property ArrangementSpacing() As SizeF
            Get
                Return myArrangementSpacing
            End Get
            Set(ByVal value As SizeF)
                myArrangementSpacing = value
            End Set
        End Property
        ''' <summary>
        ''' BreadthLimit specifies how wide a layer of children may be before it is
        ''' wrapped into another row.
        ''' </summary>
        <DefaultValue(0.0F)> _
        Public Property BreadthLimit() As Single
            Get
                ' Children are wrapped into a new row once the running row extent plus NodeSpacing
                ' plus the next child would exceed this limit; zero or less means no wrapping.
                Return Me.RootDefaults.BreadthLimit
            End Get
            Set(ByVal value As Single)
                Me.RootDefaults.BreadthLimit = value
            End Set
        End Property
        ''' <summary>
        ''' The spot at which links connect to a child's port.
        ''' </summary>
        <DefaultValue(0)> _
        Public Property ChildPortSpot() As Integer
            Get
                ' A value of 0 lets SetPortSpots choose the child's spot from the angle.
                Return Me.RootDefaults.ChildPortSpot
            End Get
            Set(ByVal value As Integer)
                Me.RootDefaults.ChildPortSpot = value
            End Set
        End Property
        ''' <summary>
        ''' Specifies the space between a node and its comments.
        ''' </summary>
        <DefaultValue(20.0F)> _
        Public Property CommentMargin() As Single
            Get
                Return Me.RootDefaults.CommentMargin
            End Get
            Set(ByVal value As Single)
                Me.RootDefaults.CommentMargin = value
            End Set
        End Property
        ''' <summary>
        ''' Specifies the spacing between comments.
        ''' </summary>
        <DefaultValue(10.0F)> _
        Public Property CommentSpacing() As Single
            Get
                Return Me.RootDefaults.CommentSpacing
            End Get
            Set(ByVal value As Single)
                Me.RootDefaults.CommentSpacing = value
            End Set
        End Property
        ''' <summary>
        ''' Specifies the compaction of layout in the tree
        ''' </summary>
        <DefaultValue(1)> _
        Public Property Compaction() As GoLayoutTreeCompaction
            Get
                ' Read only from the layout by LayoutTree, so one compaction method applies to
                ' every subtree in a run.
                Return Me.RootDefaults.Compaction
            End Get
            Set(ByVal value As GoLayoutTreeCompaction)
                Me.RootDefaults.Compaction = value
            End Set
        End Property
        ''' <summary>
        ''' Comparer is used when sorting the children of a node.
        ''' </summary>
        <Browsable(False)> _
        Public Property Comparer() As IComparer
            Get
                ' SortTreeNodeChildren uses this comparer for Ascending and Descending sorting.
                Return Me.RootDefaults.Comparer
            End Get
            Set(ByVal value As IComparer)
                Me.RootDefaults.Comparer = value
            End Set
        End Property
        ''' <summary>
        ''' Specifies the spacing between a parent and its layer of children.
        ''' </summary>
        <DefaultValue(50.0F)> _
        Public Property LayerSpacing() As Single
            Get
                ' Gap between a parent and its layer of children; negative values are clamped to
                ' minus the parent's depth along the layer axis.
                Return Me.RootDefaults.LayerSpacing
            End Get
            Set(ByVal value As Single)
                Me.RootDefaults.LayerSpacing = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the Network which contains the nodes and links to be laid out.
        ''' </summary>
        <Browsable(False)> _
        Public Overridable Property Network() As GoLayoutTreeNetwork
            Get
                Return myNetwork
            End Get
            Set(ByVal value As GoLayoutTreeNetwork)
                ' The setter links the network back to this layout and always clears Roots, so
                ' roots must be added after the network is assigned.
                myNetwork = value
                If value IsNot Nothing Then
                    value.Layout = Me
                End If
                Me.Roots.Clear()
            End Set
        End Property
        ''' <summary>
        ''' NodeIndent specifies the indentation of the children relative to their parent.
        ''' </summary>
        <DefaultValue(0.0F)> _
        Public Property NodeIndent() As Single
            Get
                ' Negative values are treated as 0 when laying out.
                Return Me.RootDefaults.NodeIndent
            End Get
            Set(ByVal value As Single)
                Me.RootDefaults.NodeIndent = value
            End Set
        End Property
        <DefaultValue(20.0F)> _
        Public Property NodeSpacing() As Single
            Get
                ' Gap between adjacent children; with block compaction it is the minimum clearance
                ' between neighbouring outlines.
                Return Me.RootDefaults.NodeSpacing
            End Get
            Set(ByVal value As Single)
                Me.RootDefaults.NodeSpacing = value
            End Set
        End Property
        ''' <summary>
        ''' Whether the trees follow the links toward their destinations or toward their sources.
        ''' </summary>
        <DefaultValue(0)> _
        Public Property Path() As GoLayoutTreePath
            Get
                ' Destination follows links from source to destination, making roots the nodes
                ' with no incoming links; Source follows them backward.
                Return myPath
            End Get
            Set(ByVal value As GoLayoutTreePath)
                myPath = value
            End Set
        End Property
        ''' <summary>
        ''' The spot at which links connect to a parent's port.
        ''' </summary>
        <DefaultValue(0)> _
        Public Property PortSpot() As Integer
            Get
                ' A value of 0 lets SetPortSpots choose the parent's spot from the angle.
                Return Me.RootDefaults.PortSpot
            End Get
            Set(ByVal value As Integer)
                Me.RootDefaults.PortSpot = value
            End Set
        End Property
        Public ReadOnly Property RootDefaults() As GoLayoutTreeNode
            Get
                Return myRootDefaults
            End Get
        End Property
        Public Property Roots() As IGoCollection
            Get
                ' Holds document objects; an empty collection makes CreateTrees call FindRoots.
                Return myRoots
            End Get
            Set(ByVal value As IGoCollection)
                myRoots = value
            End Set
        End Property
        <DefaultValue(10.0F)> _
        Public Property RowIndent() As Single
            Get
                ' Applies only under the conditions the layout methods check: Start or End
                ' alignment, or one of the route-around settings.
                Return Me.RootDefaults.RowIndent
            End Get
            Set(ByVal value As Single)
                Me.RootDefaults.RowIndent = value
            End Set
        End Property
        ''' <summary>
        ''' Specifies the spacing between rows of a
        ''' multi-row arrangement of children.
        ''' </summary>
        <DefaultValue(25.0F)> _
        Public Property RowSpacing() As Single
            Get
                ' May be negative; used between wrapped rows of children.
                Return Me.RootDefaults.RowSpacing
            End Get
            Set(ByVal value As Single)
                Me.RootDefaults.RowSpacing = value
            End Set
        End Property
        <DefaultValue(True)> _
        Public Property SetsChildPortSpot() As Boolean
            Get
                ' When False, SetPortSpots leaves the child end of each link alone.
                Return Me.RootDefaults.SetsChildPortSpot
            End Get
            Set(ByVal value As Boolean)
                Me.RootDefaults.SetsChildPortSpot = value
            End Set
        End Property
        <DefaultValue(True)> _
        Public Property SetsPortSpot() As Boolean
            Get
                ' When False, SetPortSpots leaves the parent end of each link alone.
                Return Me.RootDefaults.SetsPortSpot
            End Get
            Set(ByVal value As Boolean)
                Me.RootDefaults.SetsPortSpot = value
            End Set
        End Property
        ''' <summary>
        ''' Specifies how the children of a node are sorted.
        ''' </summary>
        <DefaultValue(0)> _
        Public Property Sorting() As GoLayoutTreeSorting
            Get
                Return Me.RootDefaults.Sorting
            End Get
            Set(ByVal value As GoLayoutTreeSorting)
                Me.RootDefaults.Sorting = value
            End Set
        End Property
        ''' <summary>
        ''' Style determines from which node each node inherits its layout properties.
        ''' </summary>
        <DefaultValue(0)> _
        Public Property Style() As GoLayoutTreeStyle
            Get
                ' Chooses, through Mom, which node's properties each node inherits.
                Return myStyle
            End Get
            Set(ByVal value As GoLayoutTreeStyle)
                myStyle = value
            End Set
        End Property

        <Serializable()> _
        Friend NotInheritable Class AlphaComparer
            Implements IComparer
            Friend Sub New()
            End Sub
            ''' <summary>
            ''' Orders layout nodes by the Text of their objects' labels, case-insensitively in the
            ''' current culture. Non-nodes sort before nodes, and nodes without a label before
            ''' labelled ones; two unlabelled nodes compare equal.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim xnode As GoLayoutTreeNode = TryCast(x, GoLayoutTreeNode)
                Dim ynode As GoLayoutTreeNode = TryCast(y, GoLayoutTreeNode)
                If xnode IsNot Nothing Then
                    If ynode Is Nothing Then
                        Return 1
                    End If
                    Dim xtext As IGoLabeledPart = TryCast(xnode.GoObject, IGoLabeledPart)
                    Dim ytext As IGoLabeledPart = TryCast(ynode.GoObject, IGoLabeledPart)
                    If xtext IsNot Nothing Then
                        If ytext IsNot Nothing Then
                            Return String.Compare(xtext.Text, ytext.Text, True, System.Globalization.CultureInfo.CurrentCulture)
                        End If
                        Return 1
                    End If
                    If ytext IsNot Nothing Then
                        Return -1
                    End If
                    Return 0
                End If
                If ynode IsNot Nothing Then
                    Return -1
                End If
                Return 0
            End Function
        End Class
        ''' <summary>
        ''' A ready shared instance that can be assigned to Comparer for label order.
        ''' </summary>
        Friend Shared ReadOnly AlphabeticNodeTextComparer As IComparer = New AlphaComparer()
    End Class

End Namespace

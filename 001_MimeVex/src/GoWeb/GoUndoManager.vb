Imports System
Imports System.Collections

Namespace GoWeb

    ''' <summary>
    ''' This is the default undo manager;
    ''' you can customize this class by overriding virtual methods.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' This class performs "compound" undoable edits, which are instances of <see cref="GoUndoManagerCompoundEdit"></see>.
    ''' These save copies of individual document changed events, as instances of <see cref="GoChangedEventArgs">GoChangedEventArgs</see>.
    ''' </para>
    ''' <para>
    ''' A compound edit represents information about document changes between calls to
    ''' <see cref="StartTransaction">StartTransaction</see> and <see cref="EndTransaction">EndTransaction</see>,
    ''' when the maximum transaction level changes from 0 to 1 and then back to 0.  This will be one
    ''' "change", which is undone and redone all as one operation by calling <see cref="Undo">Undo</see> and
    ''' <see cref="Redo">Redo</see>.
    ''' </para>
    ''' </remarks>
    <Serializable()> Public Class GoUndoManager

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as an collapsing of a node in a tree.
        ''' </summary>
        Public Const CollapsedName As String = "Collapsed"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as an collapsing of a sub-graph within a node in a tree.
        ''' </summary>
        Public Const CollapsedSubGraphName As String = "Collapsed SubGraph"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a copy.
        ''' </summary>
        Public Const CopyName As String = "Copy"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a copy of a selection.
        ''' </summary>
        Public Const CopySelectionName As String = "Copy Selection"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a cutting.
        ''' </summary>
        Public Const CutName As String = "Cut"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a deleting of a selection.
        ''' </summary>
        Public Const DeleteSelectionName As String = "Delete Selection"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a drag-created new object.
        ''' </summary>
        Public Const DragCreatedName As String = "Drag Created"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a drop.
        ''' </summary>
        Public Const DropName As String = "Drop"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as an expansion of all sub-graphs in a document
        ''' (for documents that know how to do this).
        ''' </summary>
        Public Const ExpandedAllSubGraphsName As String = "Expanded All SubGraphs"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as an expansion of a node in a tree.
        ''' </summary>
        Public Const ExpandedName As String = "Expanded"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as an expansion of a sub-graph within a node in a tree.
        ''' </summary>
        Public Const ExpandedSubGraphName As String = "Expanded SubGraph"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a moving of a selection.
        ''' </summary>
        Public Const MoveSelectionName As String = "Move Selection"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as creating a new link.
        ''' </summary>
        Public Const NewLinkName As String = "New Link"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a paste.
        ''' </summary>
        Public Const PasteName As String = "Paste"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a relinking of the source or target of a link.
        ''' </summary>
        Public Const RelinkName As String = "Relink"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as a resizing of some kind.
        ''' </summary>
        Public Const ResizeName As String = "Resize"

        ''' <summary>
        ''' Use this string for the undo presentation name of an action
        ''' that a user should view as editing some text.
        ''' </summary>
        Public Const TextEditName As String = "Text Edit"

        ''' <summary>
        ''' The edit that is still collecting changes. It is not part of myCompoundEdits until a
        ''' top-level EndTransaction commits it.
        ''' </summary>
        Private myIncompleteEdit As GoUndoManagerCompoundEdit
        Private myChecksTransactionLevel As Boolean
        ''' <summary>
        ''' Not serialized. After deserialization this is Nothing, and GetPresentationName returns
        ''' the transaction name unchanged.
        ''' </summary>
        <NonSerialized()> Private myResourceManager As Resources.ResourceManager

        Private myIsRedoing As Boolean ' whether in the middle of redoing a compound edit
        Private myIsUndoing As Boolean ' whether in the middle of undoing a compound edit
        Private myLevel As Integer ' the current transaction level

        ''' <summary>
        ''' Abort the current top-level (or outermost) transaction.
        ''' </summary>
        Public Function AbortTransaction() As Boolean
            ' Passing Nothing as pname leaves the edit's presentation name as it was.
            Return EndTransaction(False, Nothing, Nothing)
        End Function

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Adds the given document to <see cref="Documents">Documents</see>, if not already present.
        ''' </summary>
        Public Overridable Sub AddDocument(ByVal doc As GoDocument)
            ' Duplicates are ignored, so each document gets one notification per event.
            If Not myDocuments.Contains(doc) Then
                myDocuments.Add(doc)
            End If
        End Sub

        ''' <summary>
        ''' Returns whether the current change can be redone.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' If this returns true, you should be able to call <see cref="Redo">Redo</see>
        ''' and have something redone.
        ''' </remarks>
        Public Overridable Function CanRedo() As Boolean
            ' Redo and undo are refused inside a transaction and during another undo or redo. A
            ' replay cannot start in the middle of recording or of another replay.
            If TransactionLevel > 0 Then
                Return False
            End If
            If IsUndoing Then
                Return False
            End If
            If IsRedoing Then
                Return False
            End If

            Dim e As IGoUndoableEdit = EditToRedo
            If e IsNot Nothing Then
                Return e.CanRedo()
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns whether the current change can be undone.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' If this returns true, you should be able to call <see cref="Undo">Undo</see>
        ''' and have something undone.
        ''' </remarks>
        Public Overridable Function CanUndo() As Boolean
            If TransactionLevel > 0 Then
                Return False
            End If
            If IsUndoing Then
                Return False
            End If
            If IsRedoing Then
                Return False
            End If

            Dim e As IGoUndoableEdit = EditToUndo
            If e IsNot Nothing Then
                Return e.CanUndo()
            End If
            Return False
        End Function

        ''' <summary>
        ''' Clears all of the edits and resets the transaction state.
        ''' </summary>
        Public Overridable Sub Clear()
            ' Resets everything, including a transaction level above zero. A later EndTransaction
            ' then finds level 0 and returns False.
            For i As Integer = myCompoundEdits.Count - 1 To 0 Step -1
                CType(myCompoundEdits(i), IGoUndoableEdit).Clear()
            Next i
            myCompoundEdits.Clear()
            myCurrentEditIndex = -1
            myIncompleteEdit = Nothing
            myLevel = 0
            myIsUndoing = False
            myIsRedoing = False
        End Sub

        ''' <summary>
        ''' Override this if you need to add information to an edit right before it is committed.
        ''' </summary>
        ''' <param name="cedit">an edit that is being completed</param>
        ''' <returns>returns the edit to be completed and saved</returns>
        Public Overridable Function CommitCompoundEdit(ByVal cedit As GoUndoManagerCompoundEdit) As GoUndoManagerCompoundEdit
            ' An override may return a different edit, and that one is stored. It must not return
            ' Nothing, because the result is used right away.
            Return cedit
        End Function

        ''' <summary>
        ''' This handles a document changed event, by adding a <see cref="GoChangedEventArgs">GoChangedEventArgs</see>
        ''' edit to the current transaction.
        ''' </summary>
        ''' <param name="sender">typically the document</param>
        ''' <param name="e"></param>
        Public Overridable Sub DocumentChanged(ByVal sender As Object, ByVal e As GoChangedEventArgs)
            ' Changes made while an edit is replayed must not be recorded as new edits.
            If IsUndoing Then Return
            If IsRedoing Then Return

            If SkipEvent(e) Then Return

            Dim ce As GoUndoManagerCompoundEdit = CurrentEdit
            ' A completed edit is never appended to. The first change after a commit starts a new
            ' compound edit. Changes made outside any transaction are still recorded; they wait in
            ' CurrentEdit until the next top-level EndTransaction.
            If ce Is Nothing OrElse ce.IsComplete Then
                ce = New GoUndoManagerCompoundEdit()
                CurrentEdit = ce
            End If

            ' The stored entry is a new GoChangedEventArgs built from e, not e itself.
            Dim ee As New GoChangedEventArgs(e)
            ce.AddEdit(ee)

            If ChecksTransactionLevel Then
                If TransactionLevel <= 0 Then
                    GoObject.Trace("Change not within a transaction: " + ee.ToString())
                End If
            End If
        End Sub

        ''' <summary>
        ''' Ends a possibly nested transaction by reducing the <see cref="TransactionLevel">TransactionLevel</see> by 1.
        ''' </summary>
        ''' <param name="commit">whether to commit edit into the undoable edits list (in which case the Undo action
        ''' will be enabled) or to throw the edit away</param>
        ''' <param name="tname">the transaction name, passed along to the documents</param>
        ''' <param name="pname">the presentation name given to the committed edit, or <c>Nothing</c> to leave it unchanged</param>
        ''' <returns>whether this ending transaction ended a top-level (or outermost) transaction</returns>
        Public Overridable Function EndTransaction(ByVal commit As Boolean, ByVal tname As String, ByVal pname As String) As Boolean
            ' top is decided before the decrement. Calls at level 0 return False and leave the
            ' level at 0, so extra ends are ignored.
            Dim top As Boolean = (myLevel = 1)
            If myLevel > 0 Then
                myLevel -= 1
            End If
            If Not top Then Return False

            Dim ce As GoUndoManagerCompoundEdit = CurrentEdit
            ' A commit with no recorded change (ce is Nothing) takes the else branch. Documents
            ' then get the same notification as an abort, with a Nothing edit.
            If commit AndAlso ce IsNot Nothing Then
                Dim ce2 As GoUndoManagerCompoundEdit = CommitCompoundEdit(ce)
                ce2.IsComplete = True
                If pname IsNot Nothing Then
                    ce2.PresentationName = pname
                End If
                ' Committing a new edit discards every edit after the current index, that is, the
                ' redo history. After this loop Count equals myCurrentEditIndex + 1.
                For i As Integer = myCompoundEdits.Count - 1 To myCurrentEditIndex + 1 Step -1
                    CType(myCompoundEdits(i), IGoUndoableEdit).Clear()
                    myCompoundEdits.RemoveAt(i)
                Next i
                ' The oldest edit is dropped before the add, so Count never exceeds
                ' MaximumEditCount. For example, with a maximum of 3 and three edits at index 2,
                ' edit 0 is removed, the index drops to 1, the new edit is added, and the index is
                ' back at 2.
                If MaximumEditCount > 0 AndAlso myCompoundEdits.Count >= MaximumEditCount Then
                    CType(myCompoundEdits(0), IGoUndoableEdit).Clear()
                    myCompoundEdits.RemoveAt(0)
                    myCurrentEditIndex -= 1
                End If
                myCompoundEdits.Add(ce2)
                myCurrentEditIndex += 1
                For Each d As GoDocument In Documents
                    d.RaiseChanged(105, 0, ce2, 0, tname, GoObject.NullRect, 0, pname, GoObject.NullRect)
                Next d
            Else
                ' abort compound edit
                For Each d As GoDocument In Documents
                    d.RaiseChanged(106, 0, ce, 0, tname, GoObject.NullRect, 0, pname, GoObject.NullRect)
                Next d
            End If

            ' Cleared on both commit and abort, so the next change starts a fresh compound edit.
            CurrentEdit = Nothing
            Return True
        End Function

        ''' <summary>
        ''' Commits the current transaction, using <see cref="GetPresentationName">GetPresentationName</see>
        ''' to find the presentation name for the given transaction name.
        ''' </summary>
        ''' <param name="tname">the transaction name, or <c>Nothing</c></param>
        ''' <returns>whether this ended a top-level (or outermost) transaction</returns>
        Public Function FinishTransaction(ByVal tname As String) As Boolean
            ' Nothing becomes "". pname is then never Nothing here, so a finished transaction
            ' always overwrites the presentation name.
            If tname Is Nothing Then
                tname = ""
            End If
            Return EndTransaction(True, tname, GetPresentationName(tname))
        End Function

        ''' <summary>
        ''' Looks up a resource string using the <see cref="ResourceManager">ResourceManager</see>, if it is non-null,
        ''' based on the current thread's CultureInfo (see <see cref="System.Globalization.CultureInfo">CultureInfo</see>).
        ''' </summary>
        ''' <param name="tname">the transaction name, used as the resource key</param>
        ''' <returns>a localized string or the input string if unable to find a string in this UndoManager's resource map</returns>
        Public Overridable Function GetPresentationName(ByVal tname As String) As String
            If tname Is Nothing Then
                Return ""
            End If
            Dim rc As String = Nothing
            If ResourceManager IsNot Nothing Then
                rc = ResourceManager.GetString(tname, System.Globalization.CultureInfo.CurrentCulture)
            End If
            ' Falls back to the key itself when there is no ResourceManager or the key has no
            ' entry.
            If rc Is Nothing Then
                rc = tname
            End If
            Return rc
        End Function

        ''' <summary>
        ''' Perform the redo and increment <see cref="UndoEditIndex">UndoEditIndex</see>.
        ''' </summary>
        Public Overridable Sub Redo()
            ' CanRedo also makes sure EditToRedo is not Nothing below.
            If Not CanRedo() Then
                Return
            End If
            Dim e As IGoUndoableEdit = EditToRedo
            Try
                For Each d As GoDocument In Documents
                    d.RaiseChanged(109, 0, e, 0, Nothing, GoObject.NullRect, 0, Nothing, GoObject.NullRect)
                Next d
                ' The flag makes DocumentChanged ignore the changes that e.Redo makes. Finally
                ' clears it and sends the closing notification even when Redo throws.
                myIsRedoing = True
                ' The index moves to the edit being redone before e.Redo runs.
                myCurrentEditIndex += 1
                e.Redo()
            Catch ex As Exception
                GoObject.Trace("Redo: " + ex.ToString())
                Throw
            Finally
                myIsRedoing = False
                For Each d As GoDocument In Documents
                    d.RaiseChanged(110, 0, e, 0, Nothing, GoObject.NullRect, 0, Nothing, GoObject.NullRect)
                Next d
            End Try
        End Sub

        ''' <summary>
        ''' Removes the given document from <see cref="Documents">Documents</see>.
        ''' </summary>
        Public Overridable Sub RemoveDocument(ByVal doc As GoDocument)
            myDocuments.Remove(doc)
        End Sub


        ''' <summary>
        ''' Call this to determine whether an event should be left out of the compound edit.
        ''' </summary>
        ''' <param name="evt"></param>
        ''' <returns>returns true if the given event should be not be saved in the compound edit</returns>
        ''' <remarks>
        ''' This returns true if the document is <c>Nothing</c> or has SkipsUndoManager set,
        ''' or if the hint is within the range of 0 to 199,
        ''' or if the hint is 901 and the changed object is <c>Nothing</c>, skips the undo manager,
        ''' or the subhint is 1000.
        ''' </remarks>
        Public Overridable Function SkipEvent(ByVal evt As GoChangedEventArgs) As Boolean
            ' The event is kept only when all of these hold: the document exists and does not skip
            ' the undo manager, and the hint is outside 0 to 199. For hint 901 the changed object
            ' must also exist, must not skip the undo manager, and the SubHint must not be 1000.
            If Not (evt.Document Is Nothing) AndAlso Not evt.Document.SkipsUndoManager Then
                If (evt.Hint < 0 OrElse evt.Hint >= 200) Then
                    If (evt.Hint <> 901 OrElse (evt.GoObject IsNot Nothing AndAlso Not evt.GoObject.SkipsUndoManager AndAlso evt.SubHint <> 1000)) Then
                        Return False
                    End If
                End If
            End If
            Return True
        End Function


        ''' <summary>
        ''' Begin a possibly nested transaction by increasing the transaction level.
        ''' </summary>
        ''' <returns>whether this starting transaction started a top-level (or outermost) transaction</returns>
        Public Overridable Function StartTransaction() As Boolean
            myLevel += 1
            Dim top As Boolean = (myLevel = 1)
            ' Documents are notified only on the 0 to 1 step. Nested starts just raise the level.
            If top Then
                For Each d As GoDocument In Documents
                    d.RaiseChanged(104, 0, Nothing, 0, Nothing, GoObject.NullRect, 0, Nothing, GoObject.NullRect)
                Next d
            End If
            Return top
        End Function

        ''' <summary>
        ''' Perform the undo and decrement <see cref="UndoEditIndex">UndoEditIndex</see>.
        ''' </summary>
        Public Overridable Sub Undo()
            ' CanUndo also makes sure EditToUndo is not Nothing below.
            If Not CanUndo() Then
                Return
            End If
            Dim e As IGoUndoableEdit = EditToUndo
            Try
                For Each d As GoDocument In Documents
                    d.RaiseChanged(107, 0, e, 0, Nothing, GoObject.NullRect, 0, Nothing, GoObject.NullRect)
                Next d
                ' The flag makes DocumentChanged ignore the changes that e.Undo makes. Finally
                ' clears it and sends the closing notification even when Undo throws.
                myIsUndoing = True
                myCurrentEditIndex -= 1
                e.Undo()
            Catch ex As Exception
                GoObject.Trace("Undo: " + ex.ToString())
                Throw
            Finally
                myIsUndoing = False
                For Each d As GoDocument In Documents
                    d.RaiseChanged(108, 0, e, 0, Nothing, GoObject.NullRect, 0, Nothing, GoObject.NullRect)
                Next d
            End Try
        End Sub

        ''' <summary>
        ''' Returns all of the edits in the UndoManager as an IList.
        ''' </summary>
        Public ReadOnly Property AllEdits() As IList
            Get
                ' Returns the live list, not a copy. Changing it changes what Undo and Redo see.
                Return myCompoundEdits
            End Get
        End Property

        ''' <summary>
        ''' This specifies whether you want this undo manager to check whether the transaction
        ''' level is positive, and if not, whether to display a trace message, when a document changes.
        ''' </summary>
        ''' <value>
        ''' The initial value for this property is false -- never print debugging messages.
        ''' </value>
        Public Property ChecksTransactionLevel() As Boolean
            Get
                Return myChecksTransactionLevel
            End Get
            Set(ByVal value As Boolean)
                myChecksTransactionLevel = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the current undoable edit.
        ''' </summary>
        ''' <value>
        ''' The initial value is null.
        ''' </value>
        Public Property CurrentEdit() As GoUndoManagerCompoundEdit
            Get
                Return myIncompleteEdit
            End Get
            Set(ByVal value As GoUndoManagerCompoundEdit)
                myIncompleteEdit = value
            End Set
        End Property

        ''' <summary>
        ''' This returns an <c>IEnumerable</c> over the list of <see cref="GoDocument">GoDocuments</see>.
        ''' </summary>
        ''' <value>
        ''' This always returns at least a valid <c>ArrayList</c>.
        ''' </value>
        Public Overridable ReadOnly Property Documents() As IEnumerable
            Get
                Return myDocuments
            End Get
        End Property

        ''' <summary>
        ''' Return the current compound edit that would be redone.
        ''' </summary>
        Public Overridable ReadOnly Property EditToRedo() As IGoUndoableEdit
            Get
                ' Valid only while -1 <= myCurrentEditIndex <= Count - 1. With an empty list and
                ' index -1 this returns Nothing.
                If myCurrentEditIndex < myCompoundEdits.Count - 1 Then
                    Return CType(myCompoundEdits(myCurrentEditIndex + 1), IGoUndoableEdit)
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Return the current compound edit that would be undone.
        ''' </summary>
        Public Overridable ReadOnly Property EditToUndo() As IGoUndoableEdit
            Get
                If myCurrentEditIndex >= 0 AndAlso myCurrentEditIndex <= myCompoundEdits.Count - 1 Then
                    Return CType(myCompoundEdits(myCurrentEditIndex), IGoUndoableEdit)
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' This read-only property is true while a redo is still being carried out as a result of calling
        ''' <see cref="Redo">Redo</see>.
        ''' </summary>
        Public Overridable ReadOnly Property IsRedoing() As Boolean
            Get
                Return myIsRedoing
            End Get
        End Property

        ''' <summary>
        ''' This read-only property is true while an undo is still being carried out as a result of calling
        ''' <see cref="Undo">Undo</see>.
        ''' </summary>
        Public Overridable ReadOnly Property IsUndoing() As Boolean
            Get
                Return myIsUndoing
            End Get
        End Property

        ''' <summary>
        ''' If the number of undoable edits exceeds this value, the earliest edits will be removed.
        ''' </summary>
        ''' <value>
        ''' The initial value is -1, meaning that an unlimited number of edits may be saved.
        ''' </value>
        Public Property MaximumEditCount() As Integer
            Get
                Return myMaximumEditCount
            End Get
            Set(ByVal value As Integer)
                ' Zero is raised to 1. Any negative value means no limit, because EndTransaction
                ' trims only when the maximum is above zero.
                If value = 0 Then
                    value = 1
                End If
                myMaximumEditCount = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the description that should be used as the text of a menu item that will redo an event.
        ''' </summary>
        Public Overridable ReadOnly Property RedoPresentationName() As String
            Get
                Dim e As IGoUndoableEdit = EditToRedo
                If e IsNot Nothing Then
                    Return e.PresentationName
                End If
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' A <c>ResourceManager</c> instance which may be used to <c>GetString</c>.
        ''' </summary>
        ''' <value>
        ''' The initial value is null.
        ''' </value>
        Public Property ResourceManager() As Resources.ResourceManager
            Get
                Return myResourceManager
            End Get
            Set(ByVal value As Resources.ResourceManager)
                myResourceManager = value
            End Set
        End Property

        ''' <summary>
        ''' The level just describes the number of calls to <see cref="StartTransaction">StartTransaction</see>
        ''' minus the number of calls to <see cref="EndTransaction">EndTransaction</see>.
        ''' </summary>
        ''' <value>
        ''' The initial value is zero.
        ''' </value>
        Public ReadOnly Property TransactionLevel() As Integer
            Get
                Return myLevel
            End Get
        End Property

        ''' <summary>
        ''' Gets the index in the collection of <see cref="AllEdits">AllEdits</see> of the next edit to be undone.
        ''' </summary>
        ''' <value>
        ''' The initial value is -1, which indicates that there is nothing to
        ''' undo. Since <see cref="AllEdits">the AllEdits array</see> starts at index 0,
        ''' a value of 0 indicates that there is one edit to undo.
        ''' </value>
        Public ReadOnly Property UndoEditIndex() As Integer
            Get
                Return myCurrentEditIndex
            End Get
        End Property

        ''' <summary>
        ''' This returns a string that describes the undoable edit to be undone.
        ''' </summary>
        ''' <value>
        ''' Returns an undo presentation name suitable for menus,
        ''' or an empty string if there is nothing to be undone.
        ''' The initial string is "".
        ''' </value>
        Public Overridable ReadOnly Property UndoPresentationName() As String
            Get
                Dim e As IGoUndoableEdit = EditToUndo
                If e IsNot Nothing Then
                    Return e.PresentationName
                End If
                Return ""
            End Get
        End Property

        Private myCompoundEdits As New ArrayList()
        ''' <summary>
        ''' -1 means nothing to undo. The index always stays between -1 and myCompoundEdits.Count -
        ''' 1.
        ''' </summary>
        Private myCurrentEditIndex As Integer = -1 ' index of the last compound edit done
        Private myDocuments As New ArrayList()

        Private myMaximumEditCount As Integer = -1
    End Class
End Namespace

Imports System.Drawing

Namespace GoWeb

    ''' <summary>
    ''' A record of one change to a document or one of its objects; it can undo and redo itself.
    ''' </summary>
    <Serializable()> _
    Public Class GoChangedEventArgs
        Inherits EventArgs
        Implements IGoUndoableEdit

        ''' <summary>
        ''' Every field keeps its default until RaiseChanged or the setters fill it: hints and ints
        ''' are 0, rectangles are empty and references are Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' All ten fields are copied. Object, Document, OldValue and NewValue are references, so
        ''' the copy points at the same objects as e.
        ''' </summary>
        Public Sub New(ByVal e As GoChangedEventArgs)
            myHint = e.myHint
            mySubHint = e.mySubHint
            myObject = e.myObject
            myDocument = e.myDocument
            myOldInt = e.myOldInt
            myOldValue = e.myOldValue
            myOldRect = e.myOldRect
            myNewInt = e.myNewInt
            myNewValue = e.myNewValue
            myNewRect = e.myNewRect
        End Sub

        Public Property Hint() As Integer
            Get
                Return myHint
            End Get
            Set(ByVal value As Integer)
                myHint = value
            End Set
        End Property

        Public Property SubHint() As Integer
            Get
                Return mySubHint
            End Get
            Set(ByVal value As Integer)
                mySubHint = value
            End Set
        End Property

        Public Property [Object]() As Object
            Get
                Return myObject
            End Get
            Set(ByVal value As Object)
                myObject = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing when the subject is not a GoObject, as for a record about the document
        ''' itself; Apply then does nothing for hint 901.
        ''' </summary>
        Public ReadOnly Property GoObject() As GoObject
            Get
                Return TryCast(myObject, GoObject)
            End Get
        End Property

        ''' <summary>
        ''' CanUndo and CanRedo are True only while this is set, and Clear resets it to Nothing.
        ''' </summary>
        Public Property Document() As GoDocument
            Get
                Return myDocument
            End Get
            Set(ByVal value As GoDocument)
                myDocument = value
            End Set
        End Property

        Public Property OldInt() As Integer
            Get
                Return myOldInt
            End Get
            Set(ByVal value As Integer)
                myOldInt = value
            End Set
        End Property

        Public Property NewInt() As Integer
            Get
                Return myNewInt
            End Get
            Set(ByVal value As Integer)
                myNewInt = value
            End Set
        End Property

        Public Property OldValue() As Object
            Get
                Return myOldValue
            End Get
            Set(ByVal value As Object)
                myOldValue = value
            End Set
        End Property

        Public Property NewValue() As Object
            Get
                Return myNewValue
            End Get
            Set(ByVal value As Object)
                myNewValue = value
            End Set
        End Property

        Public Property OldRect() As RectangleF
            Get
                Return myOldRect
            End Get
            Set(ByVal value As RectangleF)
                myOldRect = value
            End Set
        End Property

        Public Property NewRect() As RectangleF
            Get
                Return myNewRect
            End Get
            Set(ByVal value As RectangleF)
                myNewRect = value
            End Set
        End Property

        ''' <summary>undo = True reads the old side of the record.</summary>
        Public Function GetInt(ByVal undo As Boolean) As Integer
            Return If(undo, myOldInt, myNewInt)
        End Function

        Public Function GetValue(ByVal undo As Boolean) As Object
            Return If(undo, myOldValue, myNewValue)
        End Function

        Public Function GetRect(ByVal undo As Boolean) As RectangleF
            Return If(undo, myOldRect, myNewRect)
        End Function

        ''' <summary>A Single packed by GoObject.MakeRect(Single) into X.</summary>
        Public Function GetFloat(ByVal undo As Boolean) As Single
            ' Only X is read; the rectangle's Y, Width and Height carry nothing for such a value.
            Return GetRect(undo).X
        End Function

        ''' <summary>
        ''' A point travels in X and Y of the stored rectangle, and GetSize reads a size from Width
        ''' and Height, so one record field can hold either kind.
        ''' </summary>
        Public Function GetPoint(ByVal undo As Boolean) As PointF
            Dim r As RectangleF = GetRect(undo)
            Return New PointF(r.X, r.Y)
        End Function

        Public Function GetSize(ByVal undo As Boolean) As SizeF
            Dim r As RectangleF = GetRect(undo)
            Return New SizeF(r.Width, r.Height)
        End Function

        ''' <summary>
        ''' A record can be undone or redone only while it is attached to a document, so a cleared
        ''' record reports False.
        ''' </summary>
        Public Overridable Function CanUndo() As Boolean Implements IGoUndoableEdit.CanUndo
            Return myDocument IsNot Nothing
        End Function

        Public Overridable Function CanRedo() As Boolean Implements IGoUndoableEdit.CanRedo
            Return myDocument IsNot Nothing
        End Function

        ''' <summary>
        ''' Undo and Redo differ only in the flag handed to Apply, which picks the old or new side
        ''' through GetInt, GetValue and GetRect.
        ''' </summary>
        Public Overridable Sub Undo() Implements IGoUndoableEdit.Undo
            Apply(True)
        End Sub

        Public Overridable Sub Redo() Implements IGoUndoableEdit.Redo
            Apply(False)
        End Sub

        Private Sub Apply(ByVal undo As Boolean)
            ' Hint 901 (GoDocument.ChangedObject) sends the record to the object that changed, so
            ' it can restore its own property. Every other hint goes to the document, whose
            ' ChangeValue handles layer insertions and removals.
            If myHint = 901 Then
                Dim obj As GoObject = GoObject
                If obj IsNot Nothing Then obj.ChangeValue(Me, undo)
            ElseIf myDocument IsNot Nothing Then
                myDocument.ChangeValue(Me, undo)
            End If
        End Sub

        ''' <summary>
        ''' Only the references are dropped, so a cleared record keeps no object or document alive.
        ''' The hints, ints and rectangles stay as they were.
        ''' </summary>
        Public Overridable Sub Clear() Implements IGoUndoableEdit.Clear
            myObject = Nothing
            myOldValue = Nothing
            myNewValue = Nothing
            myDocument = Nothing
        End Sub

        Public ReadOnly Property PresentationName() As String Implements IGoUndoableEdit.PresentationName
            Get
                Return ToString()
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Invariant culture keeps the numbers free of locale formatting. A record might read
            ' "Hint: 901 SubHint: 7 Object: " followed by the object's own text.
            Dim s As String = "Hint: " & myHint.ToString(Globalization.CultureInfo.InvariantCulture)
            If myHint = 901 Then s &= " SubHint: " & mySubHint.ToString(Globalization.CultureInfo.InvariantCulture)
            If myObject IsNot Nothing Then s &= " Object: " & myObject.ToString()
            Return s
        End Function

        Private myHint As Integer
        Private mySubHint As Integer
        Private myObject As Object
        Private myDocument As GoDocument
        Private myOldInt As Integer
        Private myOldValue As Object
        Private myOldRect As RectangleF
        Private myNewInt As Integer
        Private myNewValue As Object
        Private myNewRect As RectangleF
    End Class

    ''' <summary>The edits of one transaction: undone backwards, redone forwards.</summary>
    <Serializable()> _
    Public Class GoUndoManagerCompoundEdit
        Implements IGoUndoableEdit

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Once IsComplete is True, further edits are dropped without notice, so a finished
        ''' transaction's list no longer grows.
        ''' </summary>
        Public Sub AddEdit(ByVal e As IGoUndoableEdit)
            If Not myIsComplete Then myEdits.Add(e)
        End Sub

        Public Property IsComplete() As Boolean
            Get
                Return myIsComplete
            End Get
            Set(ByVal value As Boolean)
                myIsComplete = value
            End Set
        End Property

        Public Property PresentationName() As String Implements IGoUndoableEdit.PresentationName
            Get
                Return myName
            End Get
            Set(ByVal value As String)
                myName = value
            End Set
        End Property

        Public Function CanUndo() As Boolean Implements IGoUndoableEdit.CanUndo
            ' An unfinished or empty transaction can be neither undone nor redone.
            Return myIsComplete AndAlso myEdits.Count > 0
        End Function

        Public Function CanRedo() As Boolean Implements IGoUndoableEdit.CanRedo
            Return myIsComplete AndAlso myEdits.Count > 0
        End Function

        Public Sub Undo() Implements IGoUndoableEdit.Undo
            ' Edits are undone in reverse so that each one sees the state it left: edits A, B, C
            ' are undone as C, B, A and redone as A, B, C.
            For i As Integer = myEdits.Count - 1 To 0 Step -1
                CType(myEdits(i), IGoUndoableEdit).Undo()
            Next
        End Sub

        Public Sub Redo() Implements IGoUndoableEdit.Redo
            For Each e As IGoUndoableEdit In myEdits
                e.Redo()
            Next
        End Sub

        ''' <summary>
        ''' Each edit is cleared before the list is emptied. IsComplete is left as it is, so a
        ''' complete compound edit stays closed to AddEdit and, now empty, reports False from
        ''' CanUndo and CanRedo.
        ''' </summary>
        Public Sub Clear() Implements IGoUndoableEdit.Clear
            For Each e As IGoUndoableEdit In myEdits
                e.Clear()
            Next
            myEdits.Clear()
        End Sub

        Private myEdits As New ArrayList()
        Private myIsComplete As Boolean
        Private myName As String = ""
    End Class

    ''' <summary>
    ''' Enumerates a list of objects forwards or backwards; it fails when its collection changes
    ''' under it.
    ''' </summary>
    Public Structure GoCollectionEnumerator
        Implements IEnumerator, IEnumerable

        ''' <summary>
        ''' The change checks stay off until collection or group code sets the Friend fields. Reset
        ''' then parks the index just before the first object (forward) or just after the last
        ''' (backward).
        ''' </summary>
        Public Sub New(ByVal list As ArrayList, ByVal forward As Boolean)
            myList = list
            myForward = forward
            myIndex = -1
            myOriginalCollection = Nothing
            myOriginalGroup = Nothing
            myOriginalChanges = 0
            Reset()
        End Sub

        Public ReadOnly Property Current() As GoObject
            Get
                ' Before the first MoveNext and after the last, the index lies outside the list,
                ' so Current throws.
                If myIndex < 0 OrElse myIndex >= myList.Count Then Throw New InvalidOperationException("The enumerator is not positioned on an object")
                Return CType(myList(myIndex), GoObject)
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current() As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Both checks compare against the single stamp myOriginalChanges, which holds the
            ' change counter of whichever source was recorded. Any change to that source since
            ' then makes MoveNext throw.
            If myOriginalCollection IsNot Nothing AndAlso myOriginalCollection.myChanges <> myOriginalChanges Then
                Throw New InvalidOperationException("The collection changed while it was enumerated")
            End If
            If myOriginalGroup IsNot Nothing AndAlso myOriginalGroup.myChanges <> myOriginalChanges Then
                Throw New InvalidOperationException("The group changed while it was enumerated")
            End If
            ' Forward over three objects yields indexes 0, 1 and 2; the fourth call parks the
            ' index at 3 and returns False, as does every later call. Backward runs 2, 1, 0, then
            ' parks at -1.
            If myForward Then
                If myIndex + 1 < myList.Count Then
                    myIndex += 1
                    Return True
                End If
                myIndex = myList.Count
                Return False
            Else
                If myIndex - 1 >= 0 Then
                    myIndex -= 1
                    Return True
                End If
                myIndex = -1
                Return False
            End If
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            If myForward Then
                myIndex = -1
            Else
                myIndex = myList.Count
            End If
        End Sub

        ''' <summary>
        ''' The structure is copied on assignment, so this returns a reset copy with the same list
        ''' and stamps. A For Each over it leaves this instance's position alone.
        ''' </summary>
        Public Function GetEnumerator() As GoCollectionEnumerator
            Dim e As GoCollectionEnumerator = Me
            e.Reset()
            Return e
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Private myList As ArrayList
        Private myForward As Boolean
        Private myIndex As Integer
        Friend myOriginalCollection As GoCollection
        Friend myOriginalGroup As GoGroup
        Friend myOriginalChanges As Integer
    End Structure

    ''' <summary>
    ''' Maps each original object to its copy while a set of objects is copied.
    ''' </summary>
    <Serializable()> _
    Public Class GoCopyDictionary
        Inherits Hashtable

        ''' <summary>
        ''' The Hashtable keys are the originals and the values are their copies.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' This is the deserialisation constructor that Hashtable serialisation needs; it passes
        ''' everything to the base.
        ''' </summary>
        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>Copies obj, then lets the delayed references resolve against this map.</summary>
        Public Overridable Function CopyComplete(ByVal obj As GoObject) As GoObject
            ' Nothing in gives Nothing back, without touching the delayed list.
            If obj Is Nothing Then Return Nothing
            Dim c As GoObject = obj.CopyObject(Me)
            ' Finishing runs only after CopyObject has returned, so the whole object has been
            ' copied first.
            FinishDelayedCopies()
            Return c
        End Function

        Public Sub FinishDelayedCopies()
            ' Only GoLink entries are finished; any other entry is skipped. All entries are
            ' cleared afterwards, so each call starts with an empty list.
            For Each o As Object In myDelayeds.CopyArray()
                Dim l As GoLink = TryCast(o, GoLink)
                If l IsNot Nothing Then l.FinishCopy(Me)
            Next
            myDelayeds.Clear()
        End Sub

        Public ReadOnly Property Delayeds() As GoCopyDelayedsCollection
            Get
                Return myDelayeds
            End Get
        End Property

        Private myDelayeds As New GoCopyDelayedsCollection()
    End Class

End Namespace

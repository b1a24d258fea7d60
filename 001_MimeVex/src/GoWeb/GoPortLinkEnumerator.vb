' Steps forward through an ArrayList of IGoLink items, and can be used directly in For Each.
' GetEnumerator returns a reset copy of this structure, so each loop starts before the first item
' without moving the original's position. Current is valid only after MoveNext has returned True.
Option Strict On
Imports System.Collections

Imports System


Namespace GoWeb
Public Structure GoPortLinkEnumerator
    Implements System.Collections.IEnumerator, System.Collections.IEnumerable

#Region "Constructor"

    Friend Sub New(ByVal a As ArrayList)
        Me.myArray = a
        Me.myIndex = -1
        Me.Reset()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Shared by both Current properties, so the typed and untyped views raise the same error
    ''' before the first MoveNext.
    ''' </summary>
    Private Function GetCurrent() As IGoLink
        If Me.myIndex < 0 OrElse Me.myIndex >= Me.myArray.Count Then
            Throw New InvalidOperationException("GoPort.GoPortLinkEnumerator is not at a valid position for the ArrayList")
        End If
        Return CType(Me.myArray(Me.myIndex), IGoLink)
    End Function 'GetCurrent

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Assigning Me copies the structure, so resetting g leaves this instance's position
        ' unchanged.
        Dim g As GoPortLinkEnumerator = Me
        g.Reset()
        Return g
    End Function

    Public Function GetEnumerator() As GoPortLinkEnumerator
        Dim g As GoPortLinkEnumerator = Me
        g.Reset()
        Return g
    End Function

#End Region

#Region "Public Methods"

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' On an empty list the first call returns False at once and the index stays at -1.
        If Me.myIndex + 1 < Me.myArray.Count Then
            Me.myIndex += 1
            Return True
        Else
            Return False
        End If
    End Function 'MoveNext

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        Me.myIndex = -1
    End Sub 'Reset

#End Region

#Region "Properties"

    Public ReadOnly Property Current() As IGoLink
        Get
            Return Me.GetCurrent()
        End Get
    End Property

    Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Me.GetCurrent()
        End Get
    End Property

#End Region

#Region "Private and Protected Fields"

    Private myArray As ArrayList

    Private myIndex As Integer
#End Region

End Structure 'GoPortLinkEnumerator
End Namespace

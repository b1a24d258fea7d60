Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Win.UI.SizeLib
    ''' <summary>
    ''' The SLControl entries of one SLResizer, one for each tracked control.
    ''' </summary>
    <Serializable()> _
    Public Class SLControls
        Inherits CollectionBase

        Public Function Add(ByVal sLControl As SLControl) As Integer
            ' Returns the new entry's index. Nothing here rejects a control that is already
            ' tracked; ContainsControl lets a caller check first.
            Return Me.List.Add(sLControl)
        End Function

        Public Sub Remove(ByVal sLControl As SLControl)
            Me.List.Remove(sLControl)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As SLControl
            Get
                Return CType(Me.List(index), SLControl)
            End Get
        End Property

        ''' <summary>
        ''' The entry bound to MyControl, or Nothing.
        ''' </summary>
        Public Function FromControl(ByVal MyControl As Control) As SLControl
            ' Scans linearly and compares by reference, returning the first entry whose Control is
            ' this very instance.
            For Each C As SLControl In Me.List
                If C.Control Is MyControl Then Return C
            Next
            Return Nothing
        End Function

        Public Function ContainsControl(ByVal MyControl As Control) As Boolean
            ' Shares the scan in FromControl, so both methods agree on what counts as tracked.
            Return FromControl(MyControl) IsNot Nothing
        End Function
    End Class
End Namespace

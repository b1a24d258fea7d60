' Orders time blocks by ascending start. Blocks with equal starts put the longer block, the one
' with the later end, first, and blocks with identical start and end compare equal.
Imports System.Collections

Namespace Web.UI.DayPilot.Mobile
''' <summary>
''' Sorting criteria for time ranges
''' </summary>
Friend Class TimeBlockComparer
    Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim t1 As TimeBlock = CType(x, TimeBlock)
        Dim t2 As TimeBlock = CType(y, TimeBlock)

        If t1.Start < t2.Start Then
            Return (-1)
        ElseIf t1.Start > t2.Start Then
            Return 1
        End If

        ' With both starts at 9:00, ends of 11:00 and 10:00 return -1, so the 9–11 block sorts
        ' first.
        If t1.End > t2.End Then
            Return (-1)
        ElseIf t1.End < t2.End Then
            Return 1
        End If

        Return 0
    End Function
End Class
End Namespace

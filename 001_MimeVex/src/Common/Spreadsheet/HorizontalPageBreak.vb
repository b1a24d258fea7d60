' A horizontal page break at a row, spanning a column range, that can move when rows shift.
Namespace Common.Spreadsheet
Public Class HorizontalPageBreak : Inherits PageBreak
    Friend Sub New(ByVal row As Integer, ByVal firstColumn As Integer, ByVal lastColumn As Integer)
        MyBase.New(row, firstColumn, lastColumn)
    End Sub

    ''' <summary>
    ''' Breaks above rowIndex stay put, and the others move by offset, clamped between rowIndex and
    ''' 65535. For example, breakIndex 10, rowIndex 5 and offset -8 give Max(2,5)=5, so the break
    ''' lands on 5 and the result is True.
    ''' </summary>
    Friend Function FixRowIndexes(ByVal rowIndex As Integer, ByVal offset As Integer) As Boolean
        If breakIndex >= rowIndex Then
            breakIndex = Math.Min(Math.Max(breakIndex + offset, rowIndex), 65535)
            ' This is reachable only when rowIndex exceeds 65535, because the upper clamp then
            ' pulls the break below rowIndex.
            If breakIndex < rowIndex Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' For a horizontal break, the shared limit fields hold the column span and breakIndex holds
    ''' the row.
    ''' </summary>
    Public Property FirstColumn() As Integer
        Get
            Return firstLimit
        End Get
        Set(ByVal value As Integer)
            firstLimit = value
        End Set
    End Property

    Public Property LastColumn() As Integer
        Get
            Return lastLimit
        End Get
        Set(ByVal value As Integer)
            lastLimit = value
        End Set
    End Property

    Public Property Row() As Integer
        Get
            Return breakIndex
        End Get
        Set(ByVal value As Integer)
            breakIndex = value
        End Set
    End Property
End Class
End Namespace

' Keeps AbsXLSRec records in stream order: Read fills the list from a binary stream,
' SetRecordAddresses gives each record its byte offset from the sizes before it, and Write emits
' them in the same order.
#Region "Using directives"
Imports System.IO
Imports System.Collections
#End Region
Namespace  Common.ExcelLite 
    Friend Class AbsXLSRecords
        Implements System.Collections.IEnumerable

#Region "Member vars"
        Private records As System.Collections.ArrayList = New ArrayList
#End Region

#Region "Methods"
        Public Function Add(ByVal [record] As AbsXLSRec) As Integer
            Return records.Add([record])
        End Function
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return CType(records, IEnumerable).GetEnumerator
        End Function
        ''' <summary>
        ''' Each record is read with the previous one passed in; reading stops at end of stream or
        ''' when AbsXLSRec.Read returns Nothing, and the records already added are kept.
        ''' </summary>
        Public Sub Read(ByVal br As BinaryReader, ByVal operationInfo As IoOperationInfo)
            Dim r As AbsXLSRec = Nothing
            While (br.PeekChar <> -1)
                r = AbsXLSRec.Read(br, r, operationInfo)
                If r Is Nothing Then
                    Return

                End If
                Me.Add(r)
            End While
        End Sub
        ''' <summary>
        ''' Addresses are running totals of Size: sizes 20, 8 and 12 give addresses 0, 20 and 28.
        ''' </summary>
        Public Sub SetRecordAddresses()
            Dim botCurrent As Integer = 0
            For Each rec As AbsXLSRec In Me
                rec.Address = botCurrent
                Dim rc As Integer = rec.RecordCode
                botCurrent += rec.Size
            Next rec
        End Sub

        Public Sub Write(ByVal bw As BinaryWriter)
            For Each [record] As AbsXLSRec In Me
                [record].Write(bw)
            Next [record]
        End Sub
#End Region

#Region "Properties"
        Default Public ReadOnly Property Item(ByVal index As Integer) As AbsXLSRec
            Get
                Return CType(records(index), AbsXLSRec)
            End Get
        End Property

#End Region

    End Class
End Namespace

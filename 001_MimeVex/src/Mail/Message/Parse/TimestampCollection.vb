' A Timestamp-typed wrapper over the base collection's list. Add is Friend, so only code in this
' assembly fills it, and the indexer casts items back to Timestamp.
Namespace Mail.Message.Parse

    Public Class TimestampCollection
        Inherits MimeVex.Mail.Common.Collection

        Friend Sub Add(ByVal ts As Timestamp)
            Me.pArray.Add(ts)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Timestamp
            Get
                Return CType(Me.pArray.Item(index), Timestamp)
            End Get
        End Property

    End Class

End Namespace

Namespace Mail.Imap

'Provides a collection of Imap envelopes
Public Class EnvelopeCollection
    Inherits MimeVex.Mail.Common.Collection

#Region "Public Methods"

    ''' <summary>
    ''' Appends to the inherited pArray list with no null or duplicate check.
    ''' </summary>
    Public Overloads Sub Add(ByVal e As Envelope)
        pArray.Add(e)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal i As Int32) As Envelope
        Get
            ' DirectCast throws InvalidCastException if the stored item is not an Envelope.
            Return DirectCast(pArray(i), Envelope)
        End Get
    End Property

#End Region

End Class


End Namespace

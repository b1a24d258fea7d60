Namespace Crypto
''' <summary>
''' complete event to tell when the encrypt,decrypt is complete.
''' </summary>
Public Class EventComplete

    ''' <summary>
    ''' Stored as given and returned unchanged through Key, to identify which operation finished.
    ''' </summary>
    Private _key As Object

    Public Sub New(ByVal key As Object)
        _key = key
    End Sub

    Public ReadOnly Property Key() As Object
        Get
            Return Me._key
        End Get
    End Property

End Class
End Namespace

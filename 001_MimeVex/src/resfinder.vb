''' <summary>
''' Holds only a public parameterless constructor and no other members.
''' </summary>
Friend Class resfinder
    Public Sub New()
    End Sub
End Class

Imports MimeVex.Mail.Message.Parse
Imports MimeVex.Mail.Common

Namespace Mail.Message.Parse
    ''' <summary>
    ''' Holds the position and size of a body (in the main, real body)
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class BodyPointCollection
        Inherits MimeVex.Mail.Common.Collection

        ''' <summary>
        ''' DecodePart and Length walk the chunks in the order the collection enumerates them, so
        ''' add them in body order.
        ''' </summary>
        Public Sub Add(ByVal p As BodyPoint)
            MyBase.pArray.Add(p)
        End Sub


        Public Sub Remove(ByVal p As BodyPoint)
            MyBase.pArray.Remove(p)
        End Sub
    End Class
End Namespace

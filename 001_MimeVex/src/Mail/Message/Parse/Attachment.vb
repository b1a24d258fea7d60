Imports System.IO

Namespace Mail.Message.Parse
    ''' <summary>
    ''' Attachment of a parsed message; Save writes its decoded content.
    ''' </summary>
    Public Class Attachment
        Private part_ As EmailMessagePart

        Friend Sub New(ByVal part As EmailMessagePart)
            part_ = part
        End Sub

        ''' <summary>
        ''' decoded is False when the transfer encoding was not known and the data is written as it is.
        ''' </summary>
        Public Sub Save(ByVal OutStream As Stream, ByRef decoded As Boolean)
            part_.DecodePart(OutStream, decoded)
        End Sub

        ''' <summary>The file name, else the name of the part.</summary>
        Public ReadOnly Property Filename() As String
            Get
                If part_.Filename IsNot Nothing AndAlso part_.Filename.Length > 0 Then Return part_.Filename
                Return part_.Name
            End Get
        End Property
    End Class

    Public Class AttachmentCollection
        Inherits MimeVex.Mail.Common.Collection

        Friend Sub Add(ByVal a As Attachment)
            pArray.Add(a)
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As Attachment
            Get
                Return CType(pArray(i), Attachment)
            End Get
        End Property
    End Class

    Public Class EmailMessagePartCollection
        Inherits MimeVex.Mail.Common.Collection

        Public Sub Add(ByVal part As EmailMessagePart)
            pArray.Add(part)
        End Sub

        Default Public ReadOnly Property Item(ByVal i As Integer) As EmailMessagePart
            Get
                Return CType(pArray(i), EmailMessagePart)
            End Get
        End Property
    End Class
End Namespace

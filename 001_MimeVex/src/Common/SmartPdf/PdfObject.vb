' Base for PDF indirect objects. Each object holds its owning document and an object number, and
' derived classes override StreamObjectWrite to serialize themselves.
Imports System.IO

Namespace Common.SmartPdf
Public MustInherit Class PdfObject

    Friend PdfDocument As PdfDocument

    Private id_ As Integer
    Friend Overridable Sub StreamObjectWrite(ByVal sw As StreamWriter, ByVal stream As Stream)

    End Sub
    Friend Property ID() As Integer
        Get
            Return id_
        End Get
        Set(ByVal value As Integer)
            id_ = value
        End Set
    End Property
    Friend ReadOnly Property HeadR() As String
        Get
            ' Gives an indirect reference such as "5 0 R " with generation fixed at 0. HeadObj
            ' gives the matching header "5 0 obj".
            Return ID.ToString() + " 0 R "
        End Get
    End Property
    Friend ReadOnly Property HeadObj() As String
        Get
            Return ID.ToString + " 0 obj"
        End Get
    End Property
End Class
End Namespace

' Exception raised when writing to an output stream fails, such as in the quoted-printable copy;
' it takes a description and optionally the causing exception.
Imports Microsoft.VisualBasic
Imports System

Namespace Mail.Message
        Public Class OutputStreamException
            Inherits Exception

            Public Sub New(ByVal Description As String)
                MyBase.New(Description)
            End Sub

            Public Sub New(ByVal Description As String, ByVal Inner As Exception)
                MyBase.New(Description, Inner)
            End Sub
        End Class
End Namespace

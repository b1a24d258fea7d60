' Describes how one class maps to an XML tag: the tag name, the Type and its full name, and
' optionally the name of an identifying field.
Option Strict On

Namespace Web.UI.XGrid.Foundation

    Public Class SerializerProfile

        Public ClassName As String
        Public [IdField] As String = Nothing
        Public TagName As String
        Public Type As System.Type

        ''' <summary>
        ''' Only sets the tag; ClassName, Type and IdField stay Nothing.
        ''' </summary>
        Friend Sub New(ByVal TagName As String)
            Me.TagName = TagName
        End Sub

        Public Sub New(ByVal TagName As String, ByVal [Class] As System.Type)
            Me.TagName = TagName
            ClassName = [Class].FullName
            Type = [Class]
        End Sub

        Public Sub New(ByVal [IdField] As String, ByVal TagName As String, ByVal [Class] As System.Type)
            Me.[IdField] = [IdField]
            Me.TagName = TagName
            ClassName = [Class].FullName
            Type = [Class]
        End Sub

    End Class

End Namespace

Imports System.Web.UI

Namespace RapidSpell

    ''' <summary>
    ''' Writes the client script object through which the spell checkers read and write the text
    ''' of the checked box: getText(), setText(t) and tbName, the element's id. A name of the form
    ''' "form.field" (separate mode) is found as document.forms['form'].elements['field'].
    ''' inline.js holds the same Standard class for the inline checker.
    ''' </summary>
    Friend Class TextBoxHtmlInterfaceFactory

        Private _type As TextComponentInterfaceType
        Private _elementName As String

        Public Sub New(ByVal type As TextComponentInterfaceType, ByVal name As String, ByVal parent As Control)
            _type = type
            _elementName = name
            If parent IsNot Nothing AndAlso name IsNot Nothing AndAlso name <> "" Then
                Dim c As Control = parent.FindControl(name)
                If c IsNot Nothing Then _elementName = c.ClientID
            End If
        End Sub

        Private ReadOnly Property ClassName() As String
            Get
                Return "RSStandardInterface"
            End Get
        End Property

        Public Function GetHtmlInterfaceClassDef() As String
            Return "function RSStandardInterface(tbElementName){this.tbName=tbElementName;" & _
                "this.getElement=function(){var e=document.getElementById(this.tbName);" & _
                "if(e==null&&this.tbName.indexOf('.')>0){var p=this.tbName.split('.');if(document.forms[p[0]])e=document.forms[p[0]].elements[p[1]];}" & _
                "return e;};" & _
                "this.getText=function(){return this.getElement().value;};" & _
                "this.setText=function(t){this.getElement().value=t;};}"
        End Function

        Public Function GetHtmlInterfaceObjectInstanceDef(ByVal suffix As String) As String
            Return "var rsTCInt" & suffix & " = " & GetShortHtmlInterfaceObjectInstanceDef()
        End Function

        Public Function GetShortHtmlInterfaceObjectInstanceDef() As String
            Return "new " & ClassName & "('" & _elementName & "');"
        End Function
    End Class
End Namespace

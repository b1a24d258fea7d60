' Design-time support for RichHelpTip. The designer draws a fixed help icon styled with the
' control's inline Style entries, and the collection editor makes new collection items of type
' HelpImage.
Imports System.Web.UI.Design
Imports System.Text
Imports System.ComponentModel.Design

Namespace Web.UI.RichHelpTipControl

    Friend Class RichHelpTipDesigner : Inherits ControlDesigner

        Public Overrides Function GetDesignTimeHtml() As String
            Dim helpTip As RichHelpTip = DirectCast(Component, RichHelpTip)
            Dim styleString As New StringBuilder()

            styleString.AppendFormat("")

            ' Each Style entry is copied as "key:value;", so a width of 20px becomes
            ' "width:20px;".
            For Each key As String In helpTip.Style.Keys
                styleString.AppendFormat("{0}:{1};", key, helpTip.Style(key))
            Next

            Return "<img src='images/RichHelpTipIcon.GIF' alt='?' style='" & styleString.ToString & "'/>"
        End Function

    End Class

    Friend Class HelpImageCollectionEditor : Inherits CollectionEditor

        Friend Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub

        ''' <summary>
        ''' New entries added in the collection editor are created as HelpImage instances.
        ''' </summary>
        Protected Overrides Function CreateCollectionItemType() As Type
            Return GetType(HelpImage)
        End Function

    End Class

End Namespace

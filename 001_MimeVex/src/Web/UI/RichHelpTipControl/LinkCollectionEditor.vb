Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Namespace Web.UI.RichHelpTipControl
    ''' <summary>
    ''' Designer for link collection editor.
    ''' </summary>
    Friend Class LinkCollectionEditor
        Inherits CollectionEditor
        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="type">Type of item.</param>
        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub

        ''' <summary>
        ''' Create collection item.
        ''' </summary>
        ''' <returns>Type</returns>
        Protected Overloads Overrides Function CreateCollectionItemType() As Type
            ' Items added through the editor are always created as Link, whatever item type the
            ' constructor was given.
            Return GetType(Link)
        End Function
    End Class
End Namespace

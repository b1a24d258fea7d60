Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.Design


Namespace Win.UI.SizeLib
    ''' <summary>
    ''' PropertyGrid is used by the CollectionEditor dialog. This class is used by the CollectionEditor and is not meant to be used directly from your code.
    ''' </summary>
    ''' <remarks>
    ''' This class redefines the CreatePropertyTab method so that the Events tab is not
    ''' visible to the users.
    ''' </remarks>
    <ToolboxItem(False)> Friend Class ModifiedPropertyGrid
        Inherits PropertyGrid


        ''' <summary>
        ''' To ensure that the collection editor will not show the events tab.
        ''' </summary>
        ''' <param name="tabType">Type of tab</param>
        Protected Overloads Overrides Function CreatePropertyTab(ByVal tabType As Type) _
                        As PropertyTab
            ' Every requested tab type gets a ModifiedTab, because tabType is never read. The tab
            ' keeps a reference back to this grid.
            Dim _ModifiedTab As New ModifiedTab()
            _ModifiedTab.MyModifiedPropertyGrid = Me
            Return _ModifiedTab
        End Function
    End Class
End Namespace

Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI

    ' This class is the naming container of the controls found in the GridServerTemplate 
    ' class.If the naming container is not defined, the Page will be the naming container. 
    ' This will result in runtime control name collisions 
    <ToolboxItem(False)> _
    Public Class GridServerTemplateContainer
        Inherits Control
        Implements INamingContainer

        Private _dataItem As GridItem

        ''' <summary>
        ''' The GridItem passed in is exposed as DataItem, which binding expressions inside the
        ''' template read through Container.
        ''' </summary>
        Public Sub New(ByVal parent As GridItem)
            _dataItem = parent
        End Sub

        Public Overridable ReadOnly Property DataItem() As GridItem
            Get
                Return _dataItem
            End Get
        End Property

    End Class

End Namespace

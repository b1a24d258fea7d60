' Gathers small grid support types: a sort request holding a field and a SortOrder, two cell
' editors backed by XML attributes, and a design-time collection editor for grid columns. Each
' editor either starts from the entry GridRegistry.Registrants holds for its own type or wraps an
' existing XmlNode, and its properties read and write attributes on that node.
Imports System.Drawing

Namespace Web.UI.XGrid.Components.Grid

#Region " SortRequest "

    Public Class SortRequest
        Public SortField As String
        Public SortOrder As SortOrder
    End Class

#End Region

#Region " LinkEditor "

    Public Class LinkEditor
        Inherits Editor

#Region " Constructors "

        Public Sub New()
            ' Passes the GridRegistry entry stored under LinkEditor's own type to the base editor.
            MyBase.New(GridRegistry.Registrants.Item(GetType(LinkEditor)))
        End Sub

        Public Sub New(ByVal Node As System.Xml.XmlNode)
            MyBase.New(Node)
        End Sub

#End Region

#Region " Properties "

        Public Property OpenWindow() As Boolean
            Get
                ' Hands True to SetDefaultValue on every read, before the boolean attribute is
                ' fetched.
                SetDefaultValue("openwindow", True)
                Return GetBoolAttribute("openwindow")
            End Get
            Set(ByVal Value As Boolean)
                SetAttribute("openwindow", Value)
            End Set
        End Property

#End Region

    End Class

#End Region

#Region " ColumnsCollectionEditor "

    Public Class ColumnsCollectionEditor
        Inherits System.ComponentModel.Design.CollectionEditor

#Region " Constructors "

        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Limits the designer's Add choices to these three concrete column types, in this order.
        ''' </summary>
        Protected Overrides Function CreateNewItemTypes() As System.Type()

            Return New Type() {GetType(DateColumn), GetType(NumberColumn), GetType(TextColumn)}

        End Function

#End Region

    End Class

#End Region

#Region " CheckboxEditor "

    Friend Class CheckboxEditor
        Inherits DataboundEditor

#Region " Constructors "

        Public Sub New()
            MyBase.New(GridRegistry.Registrants.Item(GetType(CheckboxEditor)))
        End Sub

        Public Sub New(ByVal Node As System.Xml.XmlNode)
            MyBase.New(Node)
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Stored as a string attribute with no default; CheckedValue and UnCheckedValue are
        ''' independent and are not checked against each other.
        ''' </summary>
        Public Property CheckedValue() As String
            Get
                Return GetAttribute("checkedvalue")
            End Get
            Set(ByVal Value As String)
                SetAttribute("checkedvalue", Value)
            End Set
        End Property
        Public Property UnCheckedValue() As String
            Get
                Return GetAttribute("uncheckedvalue")
            End Get
            Set(ByVal Value As String)
                SetAttribute("uncheckedvalue", Value)
            End Set
        End Property

#End Region

    End Class

#End Region

End Namespace

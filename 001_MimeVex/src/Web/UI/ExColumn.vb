' A bound grid column whose body, header and footer cells all start hidden with display:none and
' carry ExGroupName as their CSS class. InitializeCell builds each cell's inline style from the
' row type, the DrawBorders flag, and optional background colour, text colour and header width.
' The colours default to the text "none" and the width to -1; both values mean the setting is left
' out of the style.
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls

Namespace Web.UI
Public Class ExColumn
    Inherits System.Web.UI.WebControls.BoundColumn

    Private _exGroupName As String

    Public Property ExGroupName() As String
        Get
            Return _exGroupName
        End Get
        Set(ByVal Value As String)
            _exGroupName = Value
        End Set
    End Property

    Private _drawBorders As Boolean
    Public Property DrawBorders() As Boolean
        Get
            Return _drawBorders
        End Get
        Set(ByVal Value As Boolean)
            _drawBorders = Value
        End Set
    End Property

    ''' <summary>
    ''' The literal "none" is the unset marker that InitializeCell checks; any other value is
    ''' written out as a CSS colour.
    ''' </summary>
    Private _backColor As String = "none"
    Public Property BackColor() As String
        Get
            Return _backColor
        End Get
        Set(ByVal Value As String)
            _backColor = Value
        End Set
    End Property

    Private _foreColor As String = "none"
    Public Property ForeColor() As String
        Get
            Return _foreColor
        End Get
        Set(ByVal Value As String)
            _foreColor = Value
        End Set
    End Property

    ''' <summary>
    ''' -1 means no width is written, and only header cells use Width.
    ''' </summary>
    Private _width As Integer = -1
    Public Property Width() As Integer
        Get
            Return _width
        End Get
        Set(ByVal Value As Integer)
            _width = Value
        End Set
    End Property

    Public Sub New()
        ' If the borders are previously drawn in the body,
        ' do not redraw them in the header and footer
        _drawBorders = False
    End Sub

    Public Overrides Sub InitializeCell(ByVal cell As System.Web.UI.WebControls.TableCell, ByVal columnIndex As Integer, ByVal itemType As System.Web.UI.WebControls.ListItemType)
        ' The base class initializes the cell first, and the code below then sets the CSS class
        ' and the style attribute.
        MyBase.InitializeCell(cell, columnIndex, itemType)
        Select Case itemType
            Case ListItemType.Item, _
                 ListItemType.AlternatingItem, _
            ListItemType.SelectedItem
                cell.CssClass = Me._exGroupName
                If Me._drawBorders Then
                    ' Every branch begins its style with display:none; when borders are not drawn,
                    ' body cells also drop all borders.
                    cell.Attributes.Add("style", "display:none")
                Else
                    cell.Attributes.Add("style", "display:none;border-style:none")
                End If
                If (Not (Me._backColor = "none")) Then
                    ' Each extra setting re-reads the current style and appends to it, so with
                    ' BackColor red and ForeColor blue a body cell ends up with
                    ' display:none;border-style:none;background-color:red;color:blue.
                    cell.Attributes.Add("style", (cell.Attributes("style") & (";background-color:" & Me._backColor)))
                End If
                If (Not (Me._foreColor = "none")) Then
                    cell.Attributes.Add("style", (cell.Attributes("style") & (";color:" & Me._foreColor)))
                End If
                Exit Select
            Case ListItemType.Header
                cell.CssClass = Me._exGroupName
                If Me._drawBorders Then
                    ' Header is where the left and right borders need to be draw
                    cell.Attributes.Add("style", "display:none")
                Else
                    ' When borders are not drawn, the header keeps only a solid bottom border.
                    cell.Attributes.Add("style", "display:none;border-bottom-style:solid;border-left-style:none;border-right-style:none;border-top-style:none")
                End If
                If (Not (Me._backColor = "none")) Then
                    cell.Attributes.Add("style", (cell.Attributes("style") & (";background-color:" & Me._backColor)))
                End If
                ' The width is appended in pixels; for example, 120 gives ;width:120px.
                If Not (Me._width = -1) Then
                    ' Make the collapsed width of the Header wider,
                    ' in order to match the width of the larger Item underneath
                    cell.Attributes.Add("style", (cell.Attributes("style") & (";width:" & Me._width.ToString & "px")))
                End If
                Exit Select
            Case ListItemType.Footer
                cell.CssClass = Me._exGroupName
                If Me._drawBorders Then
                    cell.Attributes.Add("style", "display:none")
                Else
                    ' The footer keeps solid top and bottom borders, and only BackColor is applied
                    ' to it, not ForeColor or Width.
                    cell.Attributes.Add("style", "display:none;border-bottom-style:solid;border-left-style:none;border-right-style:none;border-top-style:solid")
                End If
                If (Not (Me._backColor = "none")) Then
                    cell.Attributes.Add("style", (cell.Attributes("style") & (";background-color:" & Me._backColor)))
                End If
                Exit Select
            Case ListItemType.EditItem
                ' Edit rows get nothing beyond the base initialization, and row types not listed,
                ' such as separators or pagers, are left alone as well.
                Exit Select
        End Select
    End Sub
End Class
End Namespace 'ExColumn

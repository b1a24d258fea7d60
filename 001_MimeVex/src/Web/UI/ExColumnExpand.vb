' Adds controls only to header cells: the header text goes into a Label, and an image follows it.
' Other row types stay as the base BoundColumn creates them.
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls

Namespace Web.UI
''' <summary>
''' Header cell of a collapsible group: the header text plus an icon whose click calls ToggleExpand
''' with the group name, the icon and the owning grid's client ID.
''' </summary>
Public Class ExColumnExpand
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

    Public Sub New()
    End Sub

    Public Overrides Sub InitializeCell(ByVal cell As System.Web.UI.WebControls.TableCell, ByVal columnIndex As Integer, ByVal itemType As System.Web.UI.WebControls.ListItemType)
        Dim retValue As String = String.Empty
        MyBase.InitializeCell(cell, columnIndex, itemType)
        Dim icon As System.Web.UI.WebControls.Image
        Dim label As System.Web.UI.WebControls.Label

        Select Case itemType
            Case ListItemType.Header
                icon = New System.Web.UI.WebControls.Image
                ' This ID is replaced a few lines below by an ID built from the group name,
                ' ExGroupName followed by "_ctl_Icon".
                icon.ID = "Icon"
                icon.ImageUrl = "~/images/plus.gif"

                icon.Attributes.Add("onClick", ("javascript:ToggleExpand('" & _
                                  (Me._exGroupName & ("', this, '" _
                                  & (Me.Owner.ClientID & "');")))))
                ' ExGroupName must be set before header cells are built, because its ToString is
                ' called here.
                icon.ID = (Me._exGroupName.ToString() & "_ctl_Icon")

                label = New System.Web.UI.WebControls.Label
                ' The header text is copied into the label before both controls are added, so the
                ' label renders before the icon.
                label.Text = cell.Text
                cell.Controls.Add(label)
                cell.Controls.Add(icon)
                Exit Select
        End Select
    End Sub
End Class
End Namespace 'ExColumnExpand

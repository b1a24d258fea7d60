' A typed list of ListColumnDefinition items built on CollectionBase. Items render in the order
' they were added, and design mode writes one placeholder string instead.
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.zalvalin
Public Class ListColumnDefinitionItems
    Inherits System.Collections.CollectionBase

    Public Sub Add(ByVal item As ListColumnDefinition)
        List.Add(item)
    End Sub

    Public Function IndexOf(ByVal item As ListColumnDefinition) As Integer
        Return (List.IndexOf(item))
    End Function

    Friend Sub Render(ByVal output As HtmlTextWriter, ByVal inDesignMode As Boolean)
        If inDesignMode Then
            output.Write("ListColumnItems in design mode")
        Else
            ' This branch runs only outside design mode, so each item always receives False.
            For Each item As ListColumnDefinition In Me
                item.Render(output, inDesignMode)
            Next item
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As ListColumnDefinition
        Get
            ' An index outside 0 to Count-1 throws from the inner list before the cast.
            Return CType(List(index), ListColumnDefinition)
        End Get
    End Property
End Class
End Namespace

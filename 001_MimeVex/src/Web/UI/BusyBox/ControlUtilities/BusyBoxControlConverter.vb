Imports System.ComponentModel
Imports System.Collections

Namespace Web.UI.BusyBox.ControlUtilities

    ''' <summary>
    ''' Offers the sorted IDs of the BusyBox controls on the page for BusyBoxToShow.
    ''' </summary>
    Public Class BusyBoxControlConverter
        Inherits StringConverter

        ''' <summary>
        ''' Keeps only BusyBox components with a non-empty ID, so unnamed boxes are never offered.
        ''' For example, a BusyBox "b2", a BusyBox with an empty ID and a Label give just "b2".
        ''' </summary>
        Private Function GetControls(ByVal container As IContainer) As Object()
            Dim arr As New ArrayList
            For Each comp As IComponent In container.Components
                If TypeOf comp Is BusyBox Then
                    Dim c As BusyBox = CType(comp, BusyBox)
                    If c.ID IsNot Nothing AndAlso c.ID.Length <> 0 Then
                        arr.Add(c.ID)
                    End If
                End If
            Next
            ' Comparer.Default sorts strings with the current culture's comparison, so "b10" comes
            ' before "b2".
            arr.Sort(Comparer.Default)
            Return arr.ToArray()
        End Function

        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
            ' Without a context or container there is nothing to list, and Nothing is returned.
            If context IsNot Nothing AndAlso context.Container IsNot Nothing Then
                Return New TypeConverter.StandardValuesCollection(GetControls(context.Container))
            End If
            Return Nothing
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            ' False lets the property grid accept a typed ID that is not in the list.
            Return False
        End Function

        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            ' True makes the grid offer a drop-down filled from GetStandardValues.
            Return True
        End Function
    End Class

    Friend Class ControlMethods
        ''' <summary>Depth-first search by ID; Nothing when no control has it.</summary>
        Friend Shared Function FindControl(ByVal id As String, ByVal controls As System.Web.UI.ControlCollection) As System.Web.UI.Control
            ' Each control is tested before its children, so the first match in tree order wins
            ' when the same ID occurs in several naming containers.
            For Each c As System.Web.UI.Control In controls
                If c.ID = id Then Return c
                Dim found As System.Web.UI.Control = FindControl(id, c.Controls)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function
    End Class
End Namespace

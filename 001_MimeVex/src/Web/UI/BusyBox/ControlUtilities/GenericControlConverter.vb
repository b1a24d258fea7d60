' Supplies a design-time drop-down of control IDs for a string property. GetStandardValues has
' GetControls collect the non-empty IDs of the controls sited in the designer's container, sorted,
' and wraps them as the standard values. The list is only a suggestion, because exclusivity is
' reported as False.
Imports System.ComponentModel
Imports System.Collections
Imports System.Web.UI

Namespace Web.UI.BusyBox.ControlUtilities

    Public Class GenericControlConverter
        Inherits StringConverter

        Private Function GetControls(ByVal container As IContainer) As Object()
            Dim components As ComponentCollection = container.Components

            Dim arr As ArrayList = New ArrayList
            Dim listOfDesignerNamesToExclude As ArrayList = New ArrayList
            listOfDesignerNamesToExclude.Add(GetType(BusyBox))

            For Each comp As IComponent In components
                ' Types are matched exactly with Contains, so BusyBox instances are left out, but
                ' classes derived from BusyBox are not.
                If TypeOf comp Is Control AndAlso Not listOfDesignerNamesToExclude.Contains(comp.GetType()) Then
                    Dim c As Control = CType(comp, Control)

                    If c.ID IsNot Nothing AndAlso c.ID.Length <> 0 Then
                        arr.Add(String.Copy(c.ID))
                    End If
                End If
            Next

            ' Comparer.Default compares the ID strings under the current culture, which gives an
            ' alphabetical list.
            arr.Sort(Comparer.Default)

            Return arr.ToArray()
        End Function

        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' Without a designer context or container there is nothing to list, so Nothing is
            ' returned.
            If context IsNot Nothing AndAlso context.Container IsNot Nothing Then
                Dim objArr() As Object = GetControls(context.Container)

                If objArr IsNot Nothing Then
                    Return New TypeConverter.StandardValuesCollection(objArr)
                End If
            End If

            Return Nothing
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            ' False lets the user type an ID that is not in the list.
            Return False
        End Function

        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

    End Class

End Namespace

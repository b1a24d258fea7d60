Imports System.ComponentModel
Imports System.Globalization
Imports System.Web.UI

Namespace RapidSpell.Design
    ''' <summary>
    ''' Drop-down of the launcher's sibling control IDs for TextComponentName; any other name may
    ''' still be typed.
    ''' </summary>
    Friend Class TextComponentNameConverter
        Inherits TypeConverter

        ''' <summary>
        ''' Lets TextComponentName be typed freely while offering the IDs of the launcher's sibling
        ''' controls as a sorted drop-down. Only strings convert. GetStandardValues finds the
        ''' launcher either through its designer or as the instance itself, and collects the IDs of
        ''' the other controls in the same parent.
        ''' </summary>
        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            Return sourceType Is GetType(String)
        End Function

        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            ' A missing value becomes an empty name rather than an error.
            If value Is Nothing Then Return String.Empty
            ' The base helper builds the standard conversion exception for a non-string value.
            If Not TypeOf value Is String Then Throw MyBase.GetConvertFromException(value)
            Return CType(value, String)
        End Function

        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Dim values As New ArrayList
            Dim launcher As Control = Nothing
            If context IsNot Nothing Then
                ' The grid's instance may be the designer or the launcher control itself. Any
                ' other instance yields an empty list.
                If TypeOf context.Instance Is RapidSpellWebLauncherDesigner Then
                    launcher = CType(CType(context.Instance, RapidSpellWebLauncherDesigner).Component, Control)
                ElseIf TypeOf context.Instance Is Control Then
                    launcher = CType(context.Instance, Control)
                End If
            End If
            If launcher IsNot Nothing AndAlso launcher.Parent IsNot Nothing Then
                For Each c As Control In launcher.Parent.Controls
                    ' Skips the launcher itself and controls without an ID. For example, siblings
                    ' txtBody, Button1 and an unnamed label give Button1 and txtBody.
                    If c IsNot launcher AndAlso c.ID IsNot Nothing AndAlso c.ID <> "" Then values.Add(c.ID)
                Next
            End If
            values.Sort()
            Return New StandardValuesCollection(values)
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            ' False keeps the list a suggestion, so a control ID outside it can still be entered.
            Return False
        End Function

        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            ' True makes the property grid show the drop-down at all.
            Return True
        End Function
    End Class
End Namespace

' Supplies a fixed drop-down list of mask names to a designer. GetStandardValuesSupported turns
' the list on, and GetStandardValues returns StandardValues. Exclusivity is not overridden, so
' values outside the list are still accepted.
Imports System.ComponentModel

Namespace Web.UI
    Public Class MaskedInputTransformConverter
        Inherits TypeConverter
#Region "Methods"
        Public Overrides Function GetStandardValues(ByVal context As _
            System.ComponentModel.ITypeDescriptorContext) As _
            System.ComponentModel.TypeConverter.StandardValuesCollection
            Return New StandardValuesCollection(StandardValues)
        End Function

        Public Overrides Function GetStandardValuesSupported(ByVal context As _
            System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function
#End Region

        ''' <summary>
        ''' Public and mutable, so any change shows up in the next GetStandardValues call.
        ''' </summary>
        Public StandardValues As String() = {"empty", "CreditCard_VisaMasterCard", "CreditCard_AmEx", "Telephone_NorthAmerica", "ZipCode", "PostalCode", "PostalCode_Australia", "EmailAddress"}

    End Class

End Namespace

' TypeConverter for editor-typed properties. SpecifyConcreteClasses lists the concrete editor
' classes the base converter may offer through AddSupportedType. CreateInstance leaves rebuilding
' an object from its property values to the base.
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports MimeVex.Web.UI.XGrid.Designer
Imports MimeVex.Web.UI.XGrid.Foundation

Namespace Web.UI.XGrid.Components.Grid
    Public Class EditorTypeConverter : Inherits AbstractExpandableObjectConverter
        Public Overrides Function CreateInstance(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal propertyValues As System.Collections.IDictionary) As Object
            ' Adds no behaviour of its own; the base converter builds the result from the supplied
            ' property values.
            Return MyBase.CreateInstance(context, propertyValues)
        End Function
        Protected Overrides Sub SpecifyConcreteClasses(ByVal context As System.ComponentModel.ITypeDescriptorContext)
            ' Ten editor classes are registered here. An editor class left out of this list is not
            ' among the converter's supported types.
            AddSupportedType(GetType(TextEditor))
            AddSupportedType(GetType(TextAreaEditor))
            AddSupportedType(GetType(LookupEditor))
            AddSupportedType(GetType(ListboxEditor))
            AddSupportedType(GetType(CheckboxEditor))
            AddSupportedType(GetType(PasswordEditor))
            AddSupportedType(GetType(ImageEditor))
            AddSupportedType(GetType(LinkEditor))
            AddSupportedType(GetType(NumberEditor))
            AddSupportedType(GetType(DateEditor))
        End Sub
    End Class
End Namespace

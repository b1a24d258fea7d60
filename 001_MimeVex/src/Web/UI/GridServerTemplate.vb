Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI

    ' This class represents the object model of the control template, and its the type
    ' of the Template property. This control template object represents a custom control 
    ' that includes Controls, DataBindings, and other template settings.

    <DefaultProperty("Template"), ParseChildren(True), PersistChildren(False), ToolboxItem(False)> _
    Public Class GridServerTemplate
        Inherits WebControl

        ''' <summary>
        ''' This stays Nothing when the markup has no Template element. ParseChildren(True) maps the
        ''' inner markup onto properties like this one instead of onto child controls.
        ''' </summary>
        Private m_oTemplate As ITemplate

        ' The Template property is marked as TemplateContainer. This indicates that the
        ' property is a template that contains an INamingContainer. The 
        ' DesignerSerializationVisibility attribute indicates that tags will be serialized
        ' to the page as nested children tags.  The PersistanceMode attribute indicates
        ' that tags should be the contents of the Template custom control.
        <TemplateContainer(GetType(GridServerTemplateContainer)), _
        PersistenceMode(PersistenceMode.InnerProperty), Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        NotifyParentProperty(True)> _
        Public Overridable Property [Template]() As ITemplate
            Get
                Return Me.m_oTemplate
            End Get

            Set(ByVal Value As ITemplate)
                ' Code that instantiates the template must check for Nothing before calling
                ' InstantiateIn.
                m_oTemplate = Value
                Return
            End Set
        End Property

    End Class

End Namespace

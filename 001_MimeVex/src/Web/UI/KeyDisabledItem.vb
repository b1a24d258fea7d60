' Holds a single KeyCode value for data binding, and the expandable converter lets a property grid
' show Code as a nested field.
Imports System.ComponentModel

Namespace Web.UI
    <TypeConverter(GetType(ExpandableObjectConverter))> _
   Public Class KeyDisabledItem
        Private _code As KeyCode

        <Bindable(True)> _
        Public Property Code() As KeyCode
            Get
                Return _code
            End Get
            Set(ByVal value As KeyCode)
                _code = value
            End Set
        End Property

        Public Sub New()

        End Sub
    End Class
End Namespace

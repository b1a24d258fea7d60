' An attribute carrying one string, set by the constructor and replaceable through Value; without
' AttributeUsage, the default targets apply.
Namespace Web.UI.XGrid.Testing
    Public Class TestAttribute
        Inherits Attribute
        Protected m_Value As String

        Public Sub New(ByVal value As String)
            m_Value = value
        End Sub

        Public Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal value As String)
                m_Value = value
            End Set
        End Property
    End Class
End Namespace

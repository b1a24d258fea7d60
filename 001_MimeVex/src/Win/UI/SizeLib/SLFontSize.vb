Imports System.ComponentModel

Namespace Win.UI.SizeLib
    ''' <summary>
    ''' A minimum/maximum pair for a font size in points. 0 means no limit.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(SLFontSizeTypeConverter))> _
    Public Class SLFontSize
        ''' <summary>
        ''' Both limits start at 0, which means no limit. Nothing enforces Minimum &lt;= Maximum.
        ''' </summary>
        Private PMaximum As Single
        Private PMinimum As Single

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The arguments come Minimum first, then Maximum, and each is stored in its matching
        ''' field.
        ''' </summary>
        Public Sub New(ByVal Minimum As Single, ByVal Maximum As Single)
            PMinimum = Minimum
            PMaximum = Maximum
        End Sub

        ''' <summary>
        ''' With DefaultValue 0 the designer serializes only non-zero limits.
        ''' RefreshProperties.Repaint makes the property grid redraw when a limit changes.
        ''' </summary>
        <DefaultValue(0.0F), Description("Indicates the maximum size of the font."), RefreshProperties(RefreshProperties.Repaint)> _
        Public Property Maximum() As Single
            Get
                Return PMaximum
            End Get
            Set(ByVal Value As Single)
                PMaximum = Value
            End Set
        End Property

        <DefaultValue(0.0F), Description("Indicates the minimum size of the font."), RefreshProperties(RefreshProperties.Repaint)> _
        Public Property Minimum() As Single
            Get
                Return PMinimum
            End Get
            Set(ByVal Value As Single)
                PMinimum = Value
            End Set
        End Property
    End Class
End Namespace

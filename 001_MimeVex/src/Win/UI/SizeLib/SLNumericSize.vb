' Holds a minimum and a maximum Double for design-time editing, converted through
' SLNumericSizeTypeConverter and marked Serializable. The values are stored as given, and nothing
' keeps Minimum at or below Maximum.
#Region " Imports "

Imports System.ComponentModel

#End Region

Namespace Win.UI.SizeLib
    <Serializable(), TypeConverter(GetType(SLNumericSizeTypeConverter))> _
     Public Class SLNumericSize


#Region " Private Varibles "

        ''' <summary>
        ''' Both start at 0, matching the DefaultValue(0.0) on the properties, so an untouched
        ''' instance shows as default in the designer.
        ''' </summary>
        Private PMaximum As Double
        Private PMinimum As Double

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
            'Nothing to do
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal Minimum As Double, ByVal Maximum As Double)
            PMinimum = Minimum
            PMaximum = Maximum
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Maximum
        ''' </summary>
        <DefaultValue(0.0R), Description("Indicates the maximum of the Numeric value."), RefreshProperties(RefreshProperties.Repaint)> Public Property Maximum() As Double
            Get
                Return PMaximum
            End Get
            Set(ByVal Value As Double)
                ' RefreshProperties.Repaint makes the property grid redraw after this setter runs.
                PMaximum = Value
            End Set
        End Property

        ''' <summary>
        ''' Minimum
        ''' </summary>
        <DefaultValue(0.0R), Description("Indicates the minimum of the Numeric value."), RefreshProperties(RefreshProperties.Repaint)> Public Property Minimum() As Double
            Get
                Return PMinimum
            End Get
            Set(ByVal Value As Double)
                PMinimum = Value
            End Set
        End Property

#End Region

    End Class

End Namespace

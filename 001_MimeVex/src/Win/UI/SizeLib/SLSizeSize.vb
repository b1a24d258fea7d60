' Holds a minimum and a maximum Size as one designer-editable value, converted by
' SLSizeSizeTypeConverter and marked Serializable. Both sizes start as Size.Empty, and each
' Reset/ShouldSerialize pair follows the designer naming convention, so a side left at Empty is
' not persisted.
Imports System.Drawing
Imports System.ComponentModel
Imports Microsoft.Win32

Namespace Win.UI.SizeLib

<Serializable()> _
<TypeConverter(GetType(SLSizeSizeTypeConverter))> _
Public Class SLSizeSize
    Public Sub New()
    End Sub

    Public Sub New(ByVal Minimum As Size, ByVal Maximum As Size)
        Me.PMinimum = Minimum
        Me.PMaximum = Maximum
    End Sub

    Private PMaximum As Size = Size.Empty
    <RefreshProperties(RefreshProperties.Repaint)> _
    <Description("Indicates the maximum size of the Size.")> _
    Public Property Maximum() As Size
        Get
            Return Me.PMaximum
        End Get
        Set(ByVal Value As Size)
            Me.PMaximum = Value
        End Set
    End Property
    Public Sub ResetMaximum()
        Me.Maximum = Size.Empty
    End Sub
    ''' <summary>
    ''' Size equality compares width and height, so only a 0 by 0 maximum is skipped. A size of 0 by
    ''' 10 is still serialized.
    ''' </summary>
    Public Function ShouldSerializeMaximum() As Boolean
        Return Me.PMaximum <> Size.Empty
    End Function

    Private PMinimum As Size = Size.Empty
    <Description("Indicates the minimum size of the Size.")> _
    <RefreshProperties(RefreshProperties.Repaint)> _
    Public Property Minimum() As Size
        Get
            Return Me.PMinimum
        End Get
        Set(ByVal Value As Size)
            Me.PMinimum = Value
        End Set
    End Property
    Public Sub ResetMinimum()
        Me.Minimum = Size.Empty
    End Sub
    Public Function ShouldSerializeMinimum() As Boolean
        Return Me.PMinimum <> Size.Empty
    End Function
End Class

End Namespace

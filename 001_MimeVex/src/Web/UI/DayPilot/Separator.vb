' Pairs a point in time with a drawing color, and both can be read or changed after construction.
' The parameterless constructor leaves Location at DateTime.MinValue and Color at Color.Empty
' until the properties are set.
Imports System.Drawing


Namespace Web.UI.DayPilot
    Public Class Separator

        Public Sub New()
        End Sub
        Public Sub New(ByVal location As DateTime, ByVal color As System.Drawing.Color)
            Me._location = location
            Me._color = color

        End Sub
        Private _color As System.Drawing.Color
        Private _location As DateTime

        Public Property Color() As System.Drawing.Color
            Get
                Return _color
            End Get
            Set(ByVal value As System.Drawing.Color)
                _color = value
            End Set
        End Property

        Public Property Location() As DateTime
            Get
                Return _location
            End Get
            Set(ByVal value As DateTime)
                _location = value
            End Set
        End Property


    End Class


End Namespace

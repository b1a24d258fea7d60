Imports System.Drawing

Namespace GoWeb

    '''<summary>
    ''' A ''GoRectangle'' has straight edges and corners
    ''' and only a rectangular size.
    ''' Notice that the ''Pen'' and ''Brush'' settings are used.
    ''' </summary>
    <Serializable()> _
    Public Class GoRectangle
        Inherits GoShape

        '''<summary>
        ''' The default constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ' methods:

        Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
            ' The shadow is painted before the shape so that the shape covers it; the shadow is
            ' shifted by the offset and keeps the same size.
            Dim r As RectangleF = Bounds

            ' draw shadow before drawing shape
            If Shadowed Then
                Dim s As SizeF = GetShadowOffset(view)
                ' A filled shape gets a filled shadow, and only an unfilled shape gets an outline
                ' shadow.
                If Not Brush Is Nothing Then
                    Dim b As Brush = GetShadowBrush(view)
                    DrawRectangle(g, view, Nothing, b, r.X + s.Width, r.Y + s.Height, r.Width, r.Height)
                ElseIf Not Pen Is Nothing Then
                    Dim p As Pen = GetShadowPen(view, InternalPenWidth)
                    DrawRectangle(g, view, p, Nothing, r.X + s.Width, r.Y + s.Height, r.Width, r.Height)
                End If
            End If

            ' This paints at the unshifted bounds, on top of any shadow.
            DrawRectangle(g, view, Pen, Brush, r.X, r.Y, r.Width, r.Height)
        End Sub

    End Class
End Namespace
